' Defines data classes that carry user, summary and availability values in SOAP-encoded form under
' the urn:ActionWebService namespace. Every value is held in a private backing field, and each
' public property setter stores the new value and then calls its own class's RaisePropertyChanged,
' which fires INotifyPropertyChanged.PropertyChanged with the property's name. WsSummary is the
' only class that nests others: it holds arrays of WsSummarySalesdoc, WsSummaryOpenItem and
' WsSummaryDelivery beside a block of return, token and message strings that WsUser also carries.
' No class validates, converts or parses anything, so dates, amounts, quantities and flags stay as
' raw text for the caller to interpret. Option Strict and Option Explicit turn any implicit
' narrowing conversion or undeclared variable in the file into a compile error.
Option Strict On
Option Explicit On



''' <summary>
''' Holds nine user profile strings. SoapType places the type in the urn:ActionWebService namespace
''' for SOAP-encoded XML serialization. Serializable allows runtime serialization.
''' DebuggerStepThrough makes the debugger step over the accessors, and DesignerCategory("code")
''' opens the file in the code editor rather than a designer. No constructor is declared, so the
''' implicit parameterless one is what a serializer calls, and every field starts as Nothing until
''' it is assigned.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsUserIn
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Backing field reached only through its property. The XML serializer reads and writes public
    ''' properties, not private fields, so renaming a field like this one changes nothing in the
    ''' serialized XML.
    ''' </summary>
    Private first_nameField As String
    
    Private last_nameField As String
    
    Private date_formatField As String
    
    Private number_formatField As String
    
    Private languageField As String
    
    Private phoneField As String
    
    Private emailField As String
    
    Private b2c_idField As String
    
    Private b2b_idField As String
    
    ''' <summary>
    ''' No SoapElement attribute overrides the name, so the public property name is also the
    ''' serialized element name. Renaming first_name would change the XML the class reads and
    ''' writes.
    ''' </summary>
    Public Property first_name() As String
        Get
            Return Me.first_nameField
        End Get
        Set
            ' The value is stored before the event fires, so a handler that reads first_name
            ' already sees the new value. There is no equality check, so assigning the same text
            ' twice raises two events.
            Me.first_nameField = value
            ' The string must match the property name exactly, because listeners compare
            ' PropertyName against it. A misspelt name would leave anything watching first_name
            ' unaware of the change.
            Me.RaisePropertyChanged("first_name")
        End Set
    End Property
    
    Public Property last_name() As String
        Get
            Return Me.last_nameField
        End Get
        Set
            Me.last_nameField = value
            Me.RaisePropertyChanged("last_name")
        End Set
    End Property
    
    Public Property date_format() As String
        Get
            Return Me.date_formatField
        End Get
        Set
            Me.date_formatField = value
            Me.RaisePropertyChanged("date_format")
        End Set
    End Property
    
    Public Property number_format() As String
        Get
            Return Me.number_formatField
        End Get
        Set
            Me.number_formatField = value
            Me.RaisePropertyChanged("number_format")
        End Set
    End Property
    
    Public Property language() As String
        Get
            Return Me.languageField
        End Get
        Set
            Me.languageField = value
            Me.RaisePropertyChanged("language")
        End Set
    End Property
    
    Public Property phone() As String
        Get
            Return Me.phoneField
        End Get
        Set
            Me.phoneField = value
            Me.RaisePropertyChanged("phone")
        End Set
    End Property
    
    Public Property email() As String
        Get
            Return Me.emailField
        End Get
        Set
            Me.emailField = value
            Me.RaisePropertyChanged("email")
        End Set
    End Property
    
    ''' <summary>
    ''' b2c_id and b2b_id are separate strings with nothing tying them together, so either, both or
    ''' neither may be set.
    ''' </summary>
    Public Property b2c_id() As String
        Get
            Return Me.b2c_idField
        End Get
        Set
            Me.b2c_idField = value
            Me.RaisePropertyChanged("b2c_id")
        End Set
    End Property
    
    Public Property b2b_id() As String
        Get
            Return Me.b2b_idField
        End Get
        Set
            Me.b2b_idField = value
            Me.RaisePropertyChanged("b2b_id")
        End Set
    End Property
    
    ''' <summary>
    ''' Each class declares its own event rather than inheriting one. With no subscribers,
    ''' RaiseEvent does nothing and the setter still completes normally.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Protected so that a derived class can announce changes to properties it adds. A new
    ''' PropertyChangedEventArgs is built on every call, and Me is passed as the sender so one
    ''' handler can serve many instances.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' One entry of WsSummary.deliveries. It holds document, order and PO numbers and four dates, all
''' as strings, and carries the same attributes and change notification as WsUserIn.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsSummaryDelivery
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    Private doc_numberField As String
    
    Private order_numberField As String
    
    ''' <summary>
    ''' The four date fields here are plain strings in whatever format the sender wrote. Sorting or
    ''' comparing them as text need not match chronological order unless that format is fixed-width
    ''' and year-first.
    ''' </summary>
    Private order_dateField As String
    
    Private po_numberField As String
    
    Private requ_del_dateField As String
    
    Private ship_dateField As String
    
    Private delivery_dateField As String
    
    ''' <summary>
    ''' doc_number also appears in WsSummaryOpenItem and WsSummarySalesdoc, but nothing in these
    ''' classes links an entry in one array to an entry in another by that value.
    ''' </summary>
    Public Property doc_number() As String
        Get
            Return Me.doc_numberField
        End Get
        Set
            Me.doc_numberField = value
            Me.RaisePropertyChanged("doc_number")
        End Set
    End Property
    
    Public Property order_number() As String
        Get
            Return Me.order_numberField
        End Get
        Set
            Me.order_numberField = value
            Me.RaisePropertyChanged("order_number")
        End Set
    End Property
    
    Public Property order_date() As String
        Get
            Return Me.order_dateField
        End Get
        Set
            Me.order_dateField = value
            Me.RaisePropertyChanged("order_date")
        End Set
    End Property
    
    Public Property po_number() As String
        Get
            Return Me.po_numberField
        End Get
        Set
            Me.po_numberField = value
            Me.RaisePropertyChanged("po_number")
        End Set
    End Property
    
    Public Property requ_del_date() As String
        Get
            Return Me.requ_del_dateField
        End Get
        Set
            Me.requ_del_dateField = value
            Me.RaisePropertyChanged("requ_del_date")
        End Set
    End Property
    
    Public Property ship_date() As String
        Get
            Return Me.ship_dateField
        End Get
        Set
            Me.ship_dateField = value
            Me.RaisePropertyChanged("ship_date")
        End Set
    End Property
    
    Public Property delivery_date() As String
        Get
            Return Me.delivery_dateField
        End Get
        Set
            Me.delivery_dateField = value
            Me.RaisePropertyChanged("delivery_date")
        End Set
    End Property
    
    ''' <summary>
    ''' The event belongs to each delivery instance. A listener on the parent WsSummary is not told
    ''' when a field of one of its deliveries changes.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' One entry of WsSummary.open_items, with a document number, a due date, an amount and a currency,
''' all kept as strings.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsSummaryOpenItem
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    Private doc_numberField As String
    
    Private due_dateField As String
    
    ''' <summary>
    ''' amount is text, not a number, so parsing depends on culture. For example, "1,5" parses as
    ''' 1.5 under a comma-decimal culture but as 15 with Double.Parse under the invariant culture,
    ''' whose default style allows thousands separators.
    ''' </summary>
    Private amountField As String
    
    Private currencyField As String
    
    Public Property doc_number() As String
        Get
            Return Me.doc_numberField
        End Get
        Set
            Me.doc_numberField = value
            Me.RaisePropertyChanged("doc_number")
        End Set
    End Property
    
    Public Property due_date() As String
        Get
            Return Me.due_dateField
        End Get
        Set
            Me.due_dateField = value
            Me.RaisePropertyChanged("due_date")
        End Set
    End Property
    
    Public Property amount() As String
        Get
            Return Me.amountField
        End Get
        Set
            Me.amountField = value
            Me.RaisePropertyChanged("amount")
        End Set
    End Property
    
    ''' <summary>
    ''' currency sits beside amount, but nothing checks that the two are set together or agree.
    ''' </summary>
    Public Property currency() As String
        Get
            Return Me.currencyField
        End Get
        Set
            Me.currencyField = value
            Me.RaisePropertyChanged("currency")
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Same pattern as the other classes: the name argument must match one of the four property
    ''' names for listeners to react.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' One entry of WsSummary.sales_documents, the widest of the three row types. It carries document
''' identity, sales and shipping status, dates, value and the sold-to party, every one of them as a
''' string.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsSummarySalesdoc
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    Private doc_numberField As String
    
    Private doc_typeField As String
    
    Private doc_categoryField As String
    
    Private sales_areaField As String
    
    ''' <summary>
    ''' ship_status is free text, so any test on it must compare against the exact strings the
    ''' sender uses, including case.
    ''' </summary>
    Private ship_statusField As String
    
    Private po_numberField As String
    
    Private doc_dateField As String
    
    Private requ_del_dateField As String
    
    ''' <summary>
    ''' currency and net_value form a pair, as on WsSummaryOpenItem, and the same culture caveat
    ''' applies when net_value is parsed as a number.
    ''' </summary>
    Private currencyField As String
    
    Private net_valueField As String
    
    ''' <summary>
    ''' sold_to_number and sold_to_descr are independent strings, so a description can be present
    ''' without a number or the reverse.
    ''' </summary>
    Private sold_to_numberField As String
    
    Private sold_to_descrField As String
    
    Public Property doc_number() As String
        Get
            Return Me.doc_numberField
        End Get
        Set
            Me.doc_numberField = value
            Me.RaisePropertyChanged("doc_number")
        End Set
    End Property
    
    Public Property doc_type() As String
        Get
            Return Me.doc_typeField
        End Get
        Set
            Me.doc_typeField = value
            Me.RaisePropertyChanged("doc_type")
        End Set
    End Property
    
    Public Property doc_category() As String
        Get
            Return Me.doc_categoryField
        End Get
        Set
            Me.doc_categoryField = value
            Me.RaisePropertyChanged("doc_category")
        End Set
    End Property
    
    Public Property sales_area() As String
        Get
            Return Me.sales_areaField
        End Get
        Set
            Me.sales_areaField = value
            Me.RaisePropertyChanged("sales_area")
        End Set
    End Property
    
    Public Property ship_status() As String
        Get
            Return Me.ship_statusField
        End Get
        Set
            Me.ship_statusField = value
            Me.RaisePropertyChanged("ship_status")
        End Set
    End Property
    
    Public Property po_number() As String
        Get
            Return Me.po_numberField
        End Get
        Set
            Me.po_numberField = value
            Me.RaisePropertyChanged("po_number")
        End Set
    End Property
    
    Public Property doc_date() As String
        Get
            Return Me.doc_dateField
        End Get
        Set
            Me.doc_dateField = value
            Me.RaisePropertyChanged("doc_date")
        End Set
    End Property
    
    Public Property requ_del_date() As String
        Get
            Return Me.requ_del_dateField
        End Get
        Set
            Me.requ_del_dateField = value
            Me.RaisePropertyChanged("requ_del_date")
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
    
    Public Property net_value() As String
        Get
            Return Me.net_valueField
        End Get
        Set
            Me.net_valueField = value
            Me.RaisePropertyChanged("net_value")
        End Set
    End Property
    
    Public Property sold_to_number() As String
        Get
            Return Me.sold_to_numberField
        End Get
        Set
            Me.sold_to_numberField = value
            Me.RaisePropertyChanged("sold_to_number")
        End Set
    End Property
    
    Public Property sold_to_descr() As String
        Get
            Return Me.sold_to_descrField
        End Get
        Set
            Me.sold_to_descrField = value
            Me.RaisePropertyChanged("sold_to_descr")
        End Set
    End Property
    
    ''' <summary>
    ''' Listeners subscribe per sales document. Replacing the sales_documents array on WsSummary
    ''' fires WsSummary's event, not this one.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' The one container type: nine status strings plus three arrays of row objects. Each array
''' property holds a reference that can be swapped as a whole.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsSummary
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' The nine strings from return_code to msg_v4 repeat, by name and order, in WsUser. The two
    ''' classes share no base type, so code that handles both must read each one separately.
    ''' </summary>
    Private return_codeField As String
    
    Private return_valueField As String
    
    Private tokenField As String
    
    Private messageField As String
    
    Private msg_idField As String
    
    ''' <summary>
    ''' msg_v1 to msg_v4 are four fixed slots rather than an array, so the class can hold no more
    ''' than four message values.
    ''' </summary>
    Private msg_v1Field As String
    
    Private msg_v2Field As String
    
    Private msg_v3Field As String
    
    Private msg_v4Field As String
    
    ''' <summary>
    ''' The three arrays start as Nothing, not empty, so a caller must test for Nothing before a For
    ''' Each. A zero-length array and a missing one are distinct states here.
    ''' </summary>
    Private sales_documentsField() As WsSummarySalesdoc
    
    Private open_itemsField() As WsSummaryOpenItem
    
    Private deliveriesField() As WsSummaryDelivery
    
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
    
    Public Property sales_documents() As WsSummarySalesdoc()
        Get
            Return Me.sales_documentsField
        End Get
        Set
            ' Assigning replaces the whole array reference and raises one event. Changing an
            ' element in place raises nothing on WsSummary, and changing a property of an element
            ' raises only that element's own event.
            Me.sales_documentsField = value
            Me.RaisePropertyChanged("sales_documents")
        End Set
    End Property
    
    Public Property open_items() As WsSummaryOpenItem()
        Get
            Return Me.open_itemsField
        End Get
        Set
            Me.open_itemsField = value
            Me.RaisePropertyChanged("open_items")
        End Set
    End Property
    
    Public Property deliveries() As WsSummaryDelivery()
        Get
            Return Me.deliveriesField
        End Get
        Set
            Me.deliveriesField = value
            Me.RaisePropertyChanged("deliveries")
        End Set
    End Property
    
    ''' <summary>
    ''' Only reassignments of WsSummary's own twelve properties reach subscribers of this event.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' The largest class: the same status block as WsUser's sibling WsSummary, followed by display
''' flags, links, cart data, name, sold-to party, language and menu, all as strings except
''' questions.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsUser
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
    ''' The only array in this class. Like the WsSummary arrays, it starts as Nothing until
    ''' assigned.
    ''' </summary>
    Private questionsField() As String
    
    Private reset_questionField As String
    
    ''' <summary>
    ''' show_add_to_cart and show_price_info are strings, not Booleans. Because Option Strict
    ''' forbids an implicit String-to-Boolean conversion, a caller must choose explicitly which text
    ''' counts as true.
    ''' </summary>
    Private show_add_to_cartField As String
    
    Private show_price_infoField As String
    
    ''' <summary>
    ''' The link fields hold whatever text is received. No URI parsing or checking happens here, so
    ''' a malformed value surfaces only where it is used.
    ''' </summary>
    Private cart_linkField As String
    
    Private home_linkField As String
    
    Private profile_linkField As String
    
    Private email_addressField As String
    
    ''' <summary>
    ''' cart_items is a string even though it reads like a count. Option Strict rejects assigning it
    ''' straight to an Integer, so it needs an explicit parse that can fail on empty or non-numeric
    ''' text.
    ''' </summary>
    Private cart_itemsField As String
    
    Private first_nameField As String
    
    Private last_nameField As String
    
    Private sold_to_numberField As String
    
    Private sold_to_nameField As String
    
    Private languageField As String
    
    Private target_linkField As String
    
    ''' <summary>
    ''' menu is a single string. Any structure inside it is left for the caller to interpret.
    ''' </summary>
    Private menuField As String
    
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
    
    Public Property questions() As String()
        Get
            Return Me.questionsField
        End Get
        Set
            ' Replacing questions raises one event for the whole array. Editing an element in
            ' place raises none.
            Me.questionsField = value
            Me.RaisePropertyChanged("questions")
        End Set
    End Property
    
    Public Property reset_question() As String
        Get
            Return Me.reset_questionField
        End Get
        Set
            Me.reset_questionField = value
            Me.RaisePropertyChanged("reset_question")
        End Set
    End Property
    
    Public Property show_add_to_cart() As String
        Get
            Return Me.show_add_to_cartField
        End Get
        Set
            Me.show_add_to_cartField = value
            Me.RaisePropertyChanged("show_add_to_cart")
        End Set
    End Property
    
    Public Property show_price_info() As String
        Get
            Return Me.show_price_infoField
        End Get
        Set
            Me.show_price_infoField = value
            Me.RaisePropertyChanged("show_price_info")
        End Set
    End Property
    
    Public Property cart_link() As String
        Get
            Return Me.cart_linkField
        End Get
        Set
            Me.cart_linkField = value
            Me.RaisePropertyChanged("cart_link")
        End Set
    End Property
    
    Public Property home_link() As String
        Get
            Return Me.home_linkField
        End Get
        Set
            Me.home_linkField = value
            Me.RaisePropertyChanged("home_link")
        End Set
    End Property
    
    Public Property profile_link() As String
        Get
            Return Me.profile_linkField
        End Get
        Set
            Me.profile_linkField = value
            Me.RaisePropertyChanged("profile_link")
        End Set
    End Property
    
    Public Property email_address() As String
        Get
            Return Me.email_addressField
        End Get
        Set
            Me.email_addressField = value
            Me.RaisePropertyChanged("email_address")
        End Set
    End Property
    
    Public Property cart_items() As String
        Get
            Return Me.cart_itemsField
        End Get
        Set
            Me.cart_itemsField = value
            Me.RaisePropertyChanged("cart_items")
        End Set
    End Property
    
    Public Property first_name() As String
        Get
            Return Me.first_nameField
        End Get
        Set
            Me.first_nameField = value
            Me.RaisePropertyChanged("first_name")
        End Set
    End Property
    
    Public Property last_name() As String
        Get
            Return Me.last_nameField
        End Get
        Set
            Me.last_nameField = value
            Me.RaisePropertyChanged("last_name")
        End Set
    End Property
    
    Public Property sold_to_number() As String
        Get
            Return Me.sold_to_numberField
        End Get
        Set
            Me.sold_to_numberField = value
            Me.RaisePropertyChanged("sold_to_number")
        End Set
    End Property
    
    Public Property sold_to_name() As String
        Get
            Return Me.sold_to_nameField
        End Get
        Set
            Me.sold_to_nameField = value
            Me.RaisePropertyChanged("sold_to_name")
        End Set
    End Property
    
    Public Property language() As String
        Get
            Return Me.languageField
        End Get
        Set
            Me.languageField = value
            Me.RaisePropertyChanged("language")
        End Set
    End Property
    
    Public Property target_link() As String
        Get
            Return Me.target_linkField
        End Get
        Set
            Me.target_linkField = value
            Me.RaisePropertyChanged("target_link")
        End Set
    End Property
    
    Public Property menu() As String
        Get
            Return Me.menuField
        End Get
        Set
            Me.menuField = value
            Me.RaisePropertyChanged("menu")
        End Set
    End Property
    
    ''' <summary>
    ''' One event covers all twenty-five properties of WsUser, so handlers must switch on
    ''' PropertyName to react to particular ones.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Called by every setter above with a literal name. Adding a property means adding a matching
    ''' call, or listeners will not hear about it.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' One availability entry of a date, a quantity and a sales unit of measure, all strings, with the
''' same attributes and notification pattern as the other classes.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsAvailabilityInfo
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    Private dateField As String
    
    ''' <summary>
    ''' quantity is text, and its unit lives separately in sales_uom. Comparing quantities therefore
    ''' needs both values, plus a parse that follows the same culture rules as amount.
    ''' </summary>
    Private quantityField As String
    
    Private sales_uomField As String
    
    ''' <summary>
    ''' The square brackets escape Date, which is a Visual Basic keyword. The serialized element and
    ''' the notified name are still plain "date".
    ''' </summary>
    Public Property [date]() As String
        Get
            Return Me.dateField
        End Get
        Set
            Me.dateField = value
            ' The name is passed without brackets, because the brackets are only source syntax. A
            ' listener comparing PropertyName to "date" matches it.
            Me.RaisePropertyChanged("date")
        End Set
    End Property
    
    Public Property quantity() As String
        Get
            Return Me.quantityField
        End Get
        Set
            Me.quantityField = value
            Me.RaisePropertyChanged("quantity")
        End Set
    End Property
    
    Public Property sales_uom() As String
        Get
            Return Me.sales_uomField
        End Get
        Set
            Me.sales_uomField = value
            Me.RaisePropertyChanged("sales_uom")
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Identical in behaviour to the other classes' versions. The event carries only the property
    ''' name, so handlers read the new value back from the sender.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
