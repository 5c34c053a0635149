#pragma warning disable 1591

namespace AddOnGalviZa.wsRef {
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.SoapTypeAttribute(Namespace="urn:ActionWebService")]
    public partial class WsOrderHeaderIn : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string catalog_idField;
        
        private string process_typeField;
        
        private string sold_toField;
        
        private string ship_toField;
        
        private string po_numberField;
        
        private string shipping_methodField;
        
        private string freightField;
        
        private string freight_discountField;
        
        private string header_discountField;
        
        private string couponField;
        
        private string sales_areaField;
        
        private string doc_typeField;
        
        private string condition_type_priceField;
        
        /// <remarks/>
        public string catalog_id {
            get {
                return this.catalog_idField;
            }
            set {
                this.catalog_idField = value;
                this.RaisePropertyChanged("catalog_id");
            }
        }
        
        /// <remarks/>
        public string process_type {
            get {
                return this.process_typeField;
            }
            set {
                this.process_typeField = value;
                this.RaisePropertyChanged("process_type");
            }
        }
        
        /// <remarks/>
        public string sold_to {
            get {
                return this.sold_toField;
            }
            set {
                this.sold_toField = value;
                this.RaisePropertyChanged("sold_to");
            }
        }
        
        /// <remarks/>
        public string ship_to {
            get {
                return this.ship_toField;
            }
            set {
                this.ship_toField = value;
                this.RaisePropertyChanged("ship_to");
            }
        }
        
        /// <remarks/>
        public string po_number {
            get {
                return this.po_numberField;
            }
            set {
                this.po_numberField = value;
                this.RaisePropertyChanged("po_number");
            }
        }
        
        /// <remarks/>
        public string shipping_method {
            get {
                return this.shipping_methodField;
            }
            set {
                this.shipping_methodField = value;
                this.RaisePropertyChanged("shipping_method");
            }
        }
        
        /// <remarks/>
        public string freight {
            get {
                return this.freightField;
            }
            set {
                this.freightField = value;
                this.RaisePropertyChanged("freight");
            }
        }
        
        /// <remarks/>
        public string freight_discount {
            get {
                return this.freight_discountField;
            }
            set {
                this.freight_discountField = value;
                this.RaisePropertyChanged("freight_discount");
            }
        }
        
        /// <remarks/>
        public string header_discount {
            get {
                return this.header_discountField;
            }
            set {
                this.header_discountField = value;
                this.RaisePropertyChanged("header_discount");
            }
        }
        
        /// <remarks/>
        public string coupon {
            get {
                return this.couponField;
            }
            set {
                this.couponField = value;
                this.RaisePropertyChanged("coupon");
            }
        }
        
        /// <remarks/>
        public string sales_area {
            get {
                return this.sales_areaField;
            }
            set {
                this.sales_areaField = value;
                this.RaisePropertyChanged("sales_area");
            }
        }
        
        /// <remarks/>
        public string doc_type {
            get {
                return this.doc_typeField;
            }
            set {
                this.doc_typeField = value;
                this.RaisePropertyChanged("doc_type");
            }
        }
        
        /// <remarks/>
        public string condition_type_price {
            get {
                return this.condition_type_priceField;
            }
            set {
                this.condition_type_priceField = value;
                this.RaisePropertyChanged("condition_type_price");
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.SoapTypeAttribute(Namespace="urn:ActionWebService")]
    public partial class WsCustomerDataIn : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string assigned_to_sold_toField;
        
        private string partner_functionField;
        
        private string set_as_defaultField;
        
        private string catalog_idField;
        
        private string delivering_plantField;
        
        /// <remarks/>
        public string assigned_to_sold_to {
            get {
                return this.assigned_to_sold_toField;
            }
            set {
                this.assigned_to_sold_toField = value;
                this.RaisePropertyChanged("assigned_to_sold_to");
            }
        }
        
        /// <remarks/>
        public string partner_function {
            get {
                return this.partner_functionField;
            }
            set {
                this.partner_functionField = value;
                this.RaisePropertyChanged("partner_function");
            }
        }
        
        /// <remarks/>
        public string set_as_default {
            get {
                return this.set_as_defaultField;
            }
            set {
                this.set_as_defaultField = value;
                this.RaisePropertyChanged("set_as_default");
            }
        }
        
        /// <remarks/>
        public string catalog_id {
            get {
                return this.catalog_idField;
            }
            set {
                this.catalog_idField = value;
                this.RaisePropertyChanged("catalog_id");
            }
        }
        
        /// <remarks/>
        public string delivering_plant {
            get {
                return this.delivering_plantField;
            }
            set {
                this.delivering_plantField = value;
                this.RaisePropertyChanged("delivering_plant");
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.SoapTypeAttribute(Namespace="urn:ActionWebService")]
    public partial class WsAddress : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string name1Field;
        
        private string name2Field;
        
        private string street1Field;
        
        private string street2Field;
        
        private string postal_codeField;
        
        private string cityField;
        
        private string state_or_regionField;
        
        private string countryField;
        
        private string phoneField;
        
        private string tax_jurisdiction_codeField;
        
        private string vat_numberField;
        
        private string cell_phoneField;
        
        private string countyField;
        
        /// <remarks/>
        public string name1 {
            get {
                return this.name1Field;
            }
            set {
                this.name1Field = value;
                this.RaisePropertyChanged("name1");
            }
        }
        
        /// <remarks/>
        public string name2 {
            get {
                return this.name2Field;
            }
            set {
                this.name2Field = value;
                this.RaisePropertyChanged("name2");
            }
        }
        
        /// <remarks/>
        public string street1 {
            get {
                return this.street1Field;
            }
            set {
                this.street1Field = value;
                this.RaisePropertyChanged("street1");
            }
        }
        
        /// <remarks/>
        public string street2 {
            get {
                return this.street2Field;
            }
            set {
                this.street2Field = value;
                this.RaisePropertyChanged("street2");
            }
        }
        
        /// <remarks/>
        public string postal_code {
            get {
                return this.postal_codeField;
            }
            set {
                this.postal_codeField = value;
                this.RaisePropertyChanged("postal_code");
            }
        }
        
        /// <remarks/>
        public string city {
            get {
                return this.cityField;
            }
            set {
                this.cityField = value;
                this.RaisePropertyChanged("city");
            }
        }
        
        /// <remarks/>
        public string state_or_region {
            get {
                return this.state_or_regionField;
            }
            set {
                this.state_or_regionField = value;
                this.RaisePropertyChanged("state_or_region");
            }
        }
        
        /// <remarks/>
        public string country {
            get {
                return this.countryField;
            }
            set {
                this.countryField = value;
                this.RaisePropertyChanged("country");
            }
        }
        
        /// <remarks/>
        public string phone {
            get {
                return this.phoneField;
            }
            set {
                this.phoneField = value;
                this.RaisePropertyChanged("phone");
            }
        }
        
        /// <remarks/>
        public string tax_jurisdiction_code {
            get {
                return this.tax_jurisdiction_codeField;
            }
            set {
                this.tax_jurisdiction_codeField = value;
                this.RaisePropertyChanged("tax_jurisdiction_code");
            }
        }
        
        /// <remarks/>
        public string vat_number {
            get {
                return this.vat_numberField;
            }
            set {
                this.vat_numberField = value;
                this.RaisePropertyChanged("vat_number");
            }
        }
        
        /// <remarks/>
        public string cell_phone {
            get {
                return this.cell_phoneField;
            }
            set {
                this.cell_phoneField = value;
                this.RaisePropertyChanged("cell_phone");
            }
        }
        
        /// <remarks/>
        public string county {
            get {
                return this.countyField;
            }
            set {
                this.countyField = value;
                this.RaisePropertyChanged("county");
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.SoapTypeAttribute(Namespace="urn:ActionWebService")]
    public partial class WsUserIn : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string first_nameField;
        
        private string last_nameField;
        
        private string date_formatField;
        
        private string number_formatField;
        
        private string languageField;
        
        private string phoneField;
        
        private string emailField;
        
        private string b2c_idField;
        
        private string b2b_idField;
        
        /// <remarks/>
        public string first_name {
            get {
                return this.first_nameField;
            }
            set {
                this.first_nameField = value;
                this.RaisePropertyChanged("first_name");
            }
        }
        
        /// <remarks/>
        public string last_name {
            get {
                return this.last_nameField;
            }
            set {
                this.last_nameField = value;
                this.RaisePropertyChanged("last_name");
            }
        }
        
        /// <remarks/>
        public string date_format {
            get {
                return this.date_formatField;
            }
            set {
                this.date_formatField = value;
                this.RaisePropertyChanged("date_format");
            }
        }
        
        /// <remarks/>
        public string number_format {
            get {
                return this.number_formatField;
            }
            set {
                this.number_formatField = value;
                this.RaisePropertyChanged("number_format");
            }
        }
        
        /// <remarks/>
        public string language {
            get {
                return this.languageField;
            }
            set {
                this.languageField = value;
                this.RaisePropertyChanged("language");
            }
        }
        
        /// <remarks/>
        public string phone {
            get {
                return this.phoneField;
            }
            set {
                this.phoneField = value;
                this.RaisePropertyChanged("phone");
            }
        }
        
        /// <remarks/>
        public string email {
            get {
                return this.emailField;
            }
            set {
                this.emailField = value;
                this.RaisePropertyChanged("email");
            }
        }
        
        /// <remarks/>
        public string b2c_id {
            get {
                return this.b2c_idField;
            }
            set {
                this.b2c_idField = value;
                this.RaisePropertyChanged("b2c_id");
            }
        }
        
        /// <remarks/>
        public string b2b_id {
            get {
                return this.b2b_idField;
            }
            set {
                this.b2b_idField = value;
                this.RaisePropertyChanged("b2b_id");
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}

#pragma warning restore 1591
