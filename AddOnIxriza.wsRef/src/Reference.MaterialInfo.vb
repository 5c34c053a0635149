' Defines the SOAP-encoded data shapes used with a service in the urn:ActionWebService namespace:
' a material lookup result with prices, availability and messages, a wrapper holding several such
' results, a plain call result, a cart line and a tax jurisdiction record. Each class only holds
' data, and every property is backed by a private field of the same stem. Every setter stores the
' new value first and then raises PropertyChanged with the property's name, so bound views see
' changes whether they come from deserialization or from callers. WsMaterialsInfo holds
' WsMaterialInfo elements, which in turn hold WsPriceInfo and WsMessage arrays, so a response is
' read top-down through these references. All scalar values, including quantities and rates, are
' kept as text and are never parsed or checked here.
Option Strict On
Option Explicit On



''' <summary>
''' SoapType places this class in the urn:ActionWebService namespace, and with no TypeName given the
''' wire type name is the class name, so renaming the class changes what the serializer reads and
''' writes. DebuggerStepThrough makes the debugger step over these accessors, and
''' DesignerCategory("code") makes the class open in code view rather than a designer.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsMaterialInfo
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' The nine fields from here through msg_v4Field have the same names in WsMaterialsInfo and
    ''' WebServiceResult, so callers can read status the same way in each. The classes share no base
    ''' type or interface, though, so that code cannot be written once against a common type.
    ''' </summary>
    Private return_codeField As String
    
    Private return_valueField As String
    
    Private tokenField As String
    
    Private messageField As String
    
    ''' <summary>
    ''' These message id and variable fields mirror the members of WsMessage but are stored as
    ''' separate strings, so a top-level message has to be read from them and not from the error or
    ''' infos objects.
    ''' </summary>
    Private msg_idField As String
    
    Private msg_v1Field As String
    
    Private msg_v2Field As String
    
    Private msg_v3Field As String
    
    Private msg_v4Field As String
    
    Private materialField As String
    
    Private descriptionField As String
    
    Private currencyField As String
    
    Private unitField As String
    
    ''' <summary>
    ''' Array fields stay Nothing until a value is assigned, so a loop over availability,
    ''' price_infos or infos must check for Nothing first or it will throw.
    ''' </summary>
    Private availabilityField() As WsAvailabilityInfo
    
    Private price_infosField() As WsPriceInfo
    
    ''' <summary>
    ''' A single WsMessage holds the error, while infosField is an array, so one result can carry at
    ''' most one error but any number of informational messages.
    ''' </summary>
    Private errorField As WsMessage
    
    Private infosField() As WsMessage
    
    Public Property return_code() As String
        Get
            Return Me.return_codeField
        End Get
        Set
            ' Storing before raising matters: a handler that reads return_code inside
            ' PropertyChanged gets the new value. Swapping these two lines would hand every
            ' handler the old value.
            Me.return_codeField = value
            ' The name passed here must match the property name exactly, because bindings compare
            ' it as text; renaming the property without changing this literal leaves listeners
            ' waiting for a name that is never raised. There is no equality check, so assigning
            ' the same value again still raises the event.
            Me.RaisePropertyChanged("return_code")
        End Set
    End Property
    
    Public Property return_value() As String
        Get
            Return Me.return_valueField
        End Get
        Set
            Me.return_valueField = value
            Me.RaisePropertyChanged("return_value")
        End Set
    End Property
    
    Public Property token() As String
        Get
            Return Me.tokenField
        End Get
        Set
            Me.tokenField = value
            Me.RaisePropertyChanged("token")
        End Set
    End Property
    
    Public Property message() As String
        Get
            Return Me.messageField
        End Get
        Set
            Me.messageField = value
            Me.RaisePropertyChanged("message")
        End Set
    End Property
    
    Public Property msg_id() As String
        Get
            Return Me.msg_idField
        End Get
        Set
            Me.msg_idField = value
            Me.RaisePropertyChanged("msg_id")
        End Set
    End Property
    
    Public Property msg_v1() As String
        Get
            Return Me.msg_v1Field
        End Get
        Set
            Me.msg_v1Field = value
            Me.RaisePropertyChanged("msg_v1")
        End Set
    End Property
    
    Public Property msg_v2() As String
        Get
            Return Me.msg_v2Field
        End Get
        Set
            Me.msg_v2Field = value
            Me.RaisePropertyChanged("msg_v2")
        End Set
    End Property
    
    Public Property msg_v3() As String
        Get
            Return Me.msg_v3Field
        End Get
        Set
            Me.msg_v3Field = value
            Me.RaisePropertyChanged("msg_v3")
        End Set
    End Property
    
    Public Property msg_v4() As String
        Get
            Return Me.msg_v4Field
        End Get
        Set
            Me.msg_v4Field = value
            Me.RaisePropertyChanged("msg_v4")
        End Set
    End Property
    
    Public Property material() As String
        Get
            ' Each getter hands back the field directly and does no work or conversion, so reading
            ' a property never raises an event.
            Return Me.materialField
        End Get
        Set
            Me.materialField = value
            Me.RaisePropertyChanged("material")
        End Set
    End Property
    
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
            Me.RaisePropertyChanged("description")
        End Set
    End Property
    
    Public Property currency() As String
        Get
            Return Me.currencyField
        End Get
        Set
            Me.currencyField = value
            Me.RaisePropertyChanged("currency")
        End Set
    End Property
    
    Public Property unit() As String
        Get
            Return Me.unitField
        End Get
        Set
            Me.unitField = value
            Me.RaisePropertyChanged("unit")
        End Set
    End Property
    
    ''' <summary>
    ''' The getter returns the stored array itself, not a copy. Replacing an element or changing one
    ''' of its properties does not raise availability here; only assigning a whole new array does.
    ''' </summary>
    Public Property availability() As WsAvailabilityInfo()
        Get
            Return Me.availabilityField
        End Get
        Set
            Me.availabilityField = value
            Me.RaisePropertyChanged("availability")
        End Set
    End Property
    
    Public Property price_infos() As WsPriceInfo()
        Get
            Return Me.price_infosField
        End Get
        Set
            Me.price_infosField = value
            Me.RaisePropertyChanged("price_infos")
        End Set
    End Property
    
    ''' <summary>
    ''' The brackets are needed because Error is a Visual Basic keyword. The raised name "error" has
    ''' no brackets, which matches the property name as reflection and bindings see it.
    ''' </summary>
    Public Property [error]() As WsMessage
        Get
            Return Me.errorField
        End Get
        Set
            Me.errorField = value
            Me.RaisePropertyChanged("error")
        End Set
    End Property
    
    Public Property infos() As WsMessage()
        Get
            Return Me.infosField
        End Get
        Set
            Me.infosField = value
            Me.RaisePropertyChanged("infos")
        End Set
    End Property
    
    ''' <summary>
    ''' Declaring the event with Implements fulfils INotifyPropertyChanged, so data binding can find
    ''' this class as a change source. Every class here declares its own event and raiser, because
    ''' they do not share a base type.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' This is Protected so a derived class can raise the event for its own members. RaiseEvent
    ''' does nothing when no handler is attached, so the setters need no Nothing check before
    ''' calling it.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Holds one price entry of a material. rate, per and value are strings, so under Option Strict On
''' any arithmetic needs an explicit conversion by the caller. For example, setting rate to "12.50"
''' raises PropertyChanged with PropertyName "rate", and setting "12.50" again raises it a second
''' time.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsPriceInfo
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    Private price_typeField As String
    
    Private rateField As String
    
    Private rate_unitField As String
    
    Private perField As String
    
    ''' <summary>
    ''' This unit is separate from the unit on WsMaterialInfo and from rate_unit, and nothing here
    ''' keeps the three in step.
    ''' </summary>
    Private unitField As String
    
    Private valueField As String
    
    Private calc_typeField As String
    
    Public Property price_type() As String
        Get
            Return Me.price_typeField
        End Get
        Set
            Me.price_typeField = value
            Me.RaisePropertyChanged("price_type")
        End Set
    End Property
    
    Public Property rate() As String
        Get
            Return Me.rateField
        End Get
        Set
            Me.rateField = value
            Me.RaisePropertyChanged("rate")
        End Set
    End Property
    
    Public Property rate_unit() As String
        Get
            Return Me.rate_unitField
        End Get
        Set
            Me.rate_unitField = value
            Me.RaisePropertyChanged("rate_unit")
        End Set
    End Property
    
    Public Property per() As String
        Get
            Return Me.perField
        End Get
        Set
            Me.perField = value
            Me.RaisePropertyChanged("per")
        End Set
    End Property
    
    Public Property unit() As String
        Get
            Return Me.unitField
        End Get
        Set
            Me.unitField = value
            Me.RaisePropertyChanged("unit")
        End Set
    End Property
    
    ''' <summary>
    ''' This property is itself named value, which is also the name of the setter's implicit
    ''' parameter.
    ''' </summary>
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set
            ' Inside the setter, value resolves to the incoming parameter, because the parameter
            ' shadows the property of the same name. The line therefore stores the new value and
            ' does not read the property back.
            Me.valueField = value
            Me.RaisePropertyChanged("value")
        End Set
    End Property
    
    Public Property calc_type() As String
        Get
            Return Me.calc_typeField
        End Get
        Set
            Me.calc_typeField = value
            ' calc_type is stored as plain text, like every other scalar in these classes; nothing
            ' here limits which strings it may hold.
            Me.RaisePropertyChanged("calc_type")
        End Set
    End Property
    
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Holds one message as an id, a text and up to four variable strings. The same shape is used for
''' the error and infos of WsMaterialInfo, and it mirrors the loose message fields in the result
''' headers.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsMessage
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Every field starts as Nothing, so an element the reply leaves out reads back as Nothing
    ''' here.
    ''' </summary>
    Private messageField As String
    
    Private msg_idField As String
    
    Private msg_v1Field As String
    
    Private msg_v2Field As String
    
    Private msg_v3Field As String
    
    Private msg_v4Field As String
    
    Public Property message() As String
        Get
            Return Me.messageField
        End Get
        Set
            Me.messageField = value
            Me.RaisePropertyChanged("message")
        End Set
    End Property
    
    Public Property msg_id() As String
        Get
            Return Me.msg_idField
        End Get
        Set
            Me.msg_idField = value
            Me.RaisePropertyChanged("msg_id")
        End Set
    End Property
    
    Public Property msg_v1() As String
        Get
            Return Me.msg_v1Field
        End Get
        Set
            Me.msg_v1Field = value
            Me.RaisePropertyChanged("msg_v1")
        End Set
    End Property
    
    Public Property msg_v2() As String
        Get
            Return Me.msg_v2Field
        End Get
        Set
            Me.msg_v2Field = value
            Me.RaisePropertyChanged("msg_v2")
        End Set
    End Property
    
    Public Property msg_v3() As String
        Get
            Return Me.msg_v3Field
        End Get
        Set
            Me.msg_v3Field = value
            Me.RaisePropertyChanged("msg_v3")
        End Set
    End Property
    
    Public Property msg_v4() As String
        Get
            Return Me.msg_v4Field
        End Get
        Set
            Me.msg_v4Field = value
            ' This raise follows the same store-then-notify order as every other setter in the
            ' document.
            Me.RaisePropertyChanged("msg_v4")
        End Set
    End Property
    
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' This raiser builds a new PropertyChangedEventArgs on each call, so handlers may keep the
    ''' args object after the event returns.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Wraps several WsMaterialInfo results under its own status header. Each nested element also has
''' its own return_code and message fields, separate from the wrapper's, so they have to be read
''' element by element as well as on the wrapper.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsMaterialsInfo
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    Private return_codeField As String
    
    Private return_valueField As String
    
    Private tokenField As String
    
    Private messageField As String
    
    Private msg_idField As String
    
    Private msg_v1Field As String
    
    Private msg_v2Field As String
    
    Private msg_v3Field As String
    
    Private msg_v4Field As String
    
    ''' <summary>
    ''' Like the other arrays, this stays Nothing until assigned, and its elements are shared
    ''' references and not copies.
    ''' </summary>
    Private materials_infoField() As WsMaterialInfo
    
    Public Property return_code() As String
        Get
            Return Me.return_codeField
        End Get
        Set
            Me.return_codeField = value
            Me.RaisePropertyChanged("return_code")
        End Set
    End Property
    
    Public Property return_value() As String
        Get
            Return Me.return_valueField
        End Get
        Set
            Me.return_valueField = value
            Me.RaisePropertyChanged("return_value")
        End Set
    End Property
    
    Public Property token() As String
        Get
            Return Me.tokenField
        End Get
        Set
            Me.tokenField = value
            Me.RaisePropertyChanged("token")
        End Set
    End Property
    
    Public Property message() As String
        Get
            Return Me.messageField
        End Get
        Set
            Me.messageField = value
            Me.RaisePropertyChanged("message")
        End Set
    End Property
    
    Public Property msg_id() As String
        Get
            Return Me.msg_idField
        End Get
        Set
            Me.msg_idField = value
            Me.RaisePropertyChanged("msg_id")
        End Set
    End Property
    
    Public Property msg_v1() As String
        Get
            Return Me.msg_v1Field
        End Get
        Set
            Me.msg_v1Field = value
            Me.RaisePropertyChanged("msg_v1")
        End Set
    End Property
    
    Public Property msg_v2() As String
        Get
            Return Me.msg_v2Field
        End Get
        Set
            Me.msg_v2Field = value
            Me.RaisePropertyChanged("msg_v2")
        End Set
    End Property
    
    Public Property msg_v3() As String
        Get
            Return Me.msg_v3Field
        End Get
        Set
            Me.msg_v3Field = value
            Me.RaisePropertyChanged("msg_v3")
        End Set
    End Property
    
    Public Property msg_v4() As String
        Get
            Return Me.msg_v4Field
        End Get
        Set
            Me.msg_v4Field = value
            Me.RaisePropertyChanged("msg_v4")
        End Set
    End Property
    
    Public Property materials_info() As WsMaterialInfo()
        Get
            Return Me.materials_infoField
        End Get
        Set
            ' Replacing the whole array raises materials_info. Changes inside an element raise
            ' only that element's own PropertyChanged, so a listener on the wrapper does not hear
            ' them.
            Me.materials_infoField = value
            Me.RaisePropertyChanged("materials_info")
        End Set
    End Property
    
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Holds only the status, token and message fields, with no payload. It has the same members as the
''' header of WsMaterialInfo and WsMaterialsInfo, but it is a separate type, so an instance of one
''' cannot be assigned to a variable of another.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WebServiceResult
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    Private return_codeField As String
    
    Private return_valueField As String
    
    ''' <summary>
    ''' The token is stored as opaque text; nothing in this class reads, checks or changes it.
    ''' </summary>
    Private tokenField As String
    
    Private messageField As String
    
    Private msg_idField As String
    
    Private msg_v1Field As String
    
    Private msg_v2Field As String
    
    Private msg_v3Field As String
    
    Private msg_v4Field As String
    
    Public Property return_code() As String
        Get
            Return Me.return_codeField
        End Get
        Set
            Me.return_codeField = value
            Me.RaisePropertyChanged("return_code")
        End Set
    End Property
    
    Public Property return_value() As String
        Get
            Return Me.return_valueField
        End Get
        Set
            Me.return_valueField = value
            Me.RaisePropertyChanged("return_value")
        End Set
    End Property
    
    Public Property token() As String
        Get
            Return Me.tokenField
        End Get
        Set
            Me.tokenField = value
            Me.RaisePropertyChanged("token")
        End Set
    End Property
    
    Public Property message() As String
        Get
            Return Me.messageField
        End Get
        Set
            Me.messageField = value
            Me.RaisePropertyChanged("message")
        End Set
    End Property
    
    Public Property msg_id() As String
        Get
            Return Me.msg_idField
        End Get
        Set
            Me.msg_idField = value
            Me.RaisePropertyChanged("msg_id")
        End Set
    End Property
    
    Public Property msg_v1() As String
        Get
            Return Me.msg_v1Field
        End Get
        Set
            Me.msg_v1Field = value
            Me.RaisePropertyChanged("msg_v1")
        End Set
    End Property
    
    Public Property msg_v2() As String
        Get
            Return Me.msg_v2Field
        End Get
        Set
            Me.msg_v2Field = value
            Me.RaisePropertyChanged("msg_v2")
        End Set
    End Property
    
    Public Property msg_v3() As String
        Get
            Return Me.msg_v3Field
        End Get
        Set
            Me.msg_v3Field = value
            Me.RaisePropertyChanged("msg_v3")
        End Set
    End Property
    
    Public Property msg_v4() As String
        Get
            Return Me.msg_v4Field
        End Get
        Set
            Me.msg_v4Field = value
            Me.RaisePropertyChanged("msg_v4")
        End Set
    End Property
    
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Describes one cart line as text fields. Nothing here checks that material or unit are present
''' before an instance is used.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsCartMaterialIn
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    Private materialField As String
    
    ''' <summary>
    ''' quantity is a String, so no rounding, range check or unit conversion takes place. "2" and
    ''' "2.000" are stored as given and stay different strings.
    ''' </summary>
    Private quantityField As String
    
    Private descriptionField As String
    
    Private unitField As String
    
    Private characteristicsField As String
    
    Private dataField As String
    
    Private sourceField As String
    
    Private item_typeField As String
    
    Public Property material() As String
        Get
            Return Me.materialField
        End Get
        Set
            Me.materialField = value
            Me.RaisePropertyChanged("material")
        End Set
    End Property
    
    Public Property quantity() As String
        Get
            Return Me.quantityField
        End Get
        Set
            Me.quantityField = value
            ' The raise happens after the store, like every other setter, so a handler that reads
            ' quantity sees the new text.
            Me.RaisePropertyChanged("quantity")
        End Set
    End Property
    
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
            Me.RaisePropertyChanged("description")
        End Set
    End Property
    
    Public Property unit() As String
        Get
            Return Me.unitField
        End Get
        Set
            Me.unitField = value
            Me.RaisePropertyChanged("unit")
        End Set
    End Property
    
    Public Property characteristics() As String
        Get
            Return Me.characteristicsField
        End Get
        Set
            Me.characteristicsField = value
            Me.RaisePropertyChanged("characteristics")
        End Set
    End Property
    
    ''' <summary>
    ''' data and characteristics are free text with no structure imposed here; any format they carry
    ''' is handled outside these classes.
    ''' </summary>
    Public Property data() As String
        Get
            Return Me.dataField
        End Get
        Set
            Me.dataField = value
            Me.RaisePropertyChanged("data")
        End Set
    End Property
    
    Public Property source() As String
        Get
            Return Me.sourceField
        End Get
        Set
            Me.sourceField = value
            Me.RaisePropertyChanged("source")
        End Set
    End Property
    
    Public Property item_type() As String
        Get
            Return Me.item_typeField
        End Get
        Set
            Me.item_typeField = value
            Me.RaisePropertyChanged("item_type")
        End Set
    End Property
    
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' TypeName is set here, so the SOAP type name is the given string and not the class name. The
''' class can be renamed without affecting the wire format, but changing this string breaks the
''' mapping to the service's type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute(TypeName:="WsTaxJurisdictionCodes..TaxJurisdictionCode", [Namespace]:="urn:ActionWebService")>  _
Public Class WsTaxJurisdictionCodesTaxJurisdictionCode
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    Private tax_jurisdiction_codeField As String
    
    Private cityField As String
    
    Private countryField As String
    
    Private countyField As String
    
    Private zip_codeField As String
    
    ''' <summary>
    ''' out_of_city is held as a String and not a Boolean, so callers compare its text themselves;
    ''' no conversion is done here.
    ''' </summary>
    Private out_of_cityField As String
    
    Private stateField As String
    
    Public Property tax_jurisdiction_code() As String
        Get
            Return Me.tax_jurisdiction_codeField
        End Get
        Set
            Me.tax_jurisdiction_codeField = value
            Me.RaisePropertyChanged("tax_jurisdiction_code")
        End Set
    End Property
    
    Public Property city() As String
        Get
            Return Me.cityField
        End Get
        Set
            Me.cityField = value
            Me.RaisePropertyChanged("city")
        End Set
    End Property
    
    Public Property country() As String
        Get
            Return Me.countryField
        End Get
        Set
            Me.countryField = value
            Me.RaisePropertyChanged("country")
        End Set
    End Property
    
    Public Property county() As String
        Get
            Return Me.countyField
        End Get
        Set
            Me.countyField = value
            Me.RaisePropertyChanged("county")
        End Set
    End Property
    
    ''' <summary>
    ''' zip_code as text keeps leading zeros and letters, which a numeric type would lose or reject.
    ''' </summary>
    Public Property zip_code() As String
        Get
            Return Me.zip_codeField
        End Get
        Set
            Me.zip_codeField = value
            Me.RaisePropertyChanged("zip_code")
        End Set
    End Property
    
    Public Property out_of_city() As String
        Get
            Return Me.out_of_cityField
        End Get
        Set
            Me.out_of_cityField = value
            Me.RaisePropertyChanged("out_of_city")
        End Set
    End Property
    
    Public Property state() As String
        Get
            Return Me.stateField
        End Get
        Set
            Me.stateField = value
            ' Like every setter, this raises even when the new state equals the old one.
            Me.RaisePropertyChanged("state")
        End Set
    End Property
    
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' This raiser works like the others: the setters pass in the property name, and the event
    ''' reports this instance as the sender.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
