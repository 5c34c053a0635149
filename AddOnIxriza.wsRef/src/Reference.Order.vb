' Defines plain data classes that carry values to and from a SOAP service in the
' urn:ActionWebService namespace. Three top-level classes (tax jurisdiction codes, availability
' check, order) share a block of status fields and each carries its own array or header payload,
' while the remaining classes are the nested records and a material/quantity input pair. Every
' class keeps its values in private fields behind properties whose setters store the value and
' then raise PropertyChanged with the property's name, so bound views follow each assignment. All
' scalar values, dates and quantities included, are strings that callers must parse themselves.
Imports System.ComponentModel
Imports System.Xml.Serialization

''' <summary>
''' The SOAP type attribute places this type in the urn:ActionWebService namespace for SOAP-encoded
''' XML serialization. No member carries a name override, so element names come straight from the
''' property names, and renaming a property changes what is read and written on the wire.
''' DebuggerStepThrough makes the debugger step over these accessors.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsTaxJurisdictionCodes
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' The nine string fields from here through msg_v4Field are repeated field for field in
    ''' WsAvailabilityCheck and WsOrder. They are copied rather than inherited from a common base,
    ''' so adding, renaming or retyping one means editing all three classes, or code that reads them
    ''' generically will see them diverge.
    ''' </summary>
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
    ''' Holds Nothing until assigned. The getter returns this same array reference, so code that
    ''' replaces an element inside it raises no PropertyChanged; only assigning a whole new array
    ''' through the property notifies listeners.
    ''' </summary>
    Private tax_jurisdiction_codesField() As WsTaxJurisdictionCodesTaxJurisdictionCode

    Public Property return_code() As String
        Get
            Return Me.return_codeField
        End Get
        Set
            ' The value is stored before notification, so a handler that reads the property back
            ' inside PropertyChanged already sees the new value. There is no equality check:
            ' assigning the value it already holds still raises the event.
            Me.return_codeField = value
            ' The literal must match the property name exactly. Listeners such as data bindings
            ' use it to decide which property to refresh, and a rename that misses this string
            ' leaves them showing stale data without any error.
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

    ''' <summary>
    ''' Element type is WsTaxJurisdictionCodesTaxJurisdictionCode; this class only stores and hands
    ''' back the array and does nothing to its contents.
    ''' </summary>
    Public Property tax_jurisdiction_codes() As WsTaxJurisdictionCodesTaxJurisdictionCode()
        Get
            Return Me.tax_jurisdiction_codesField
        End Get
        Set
            Me.tax_jurisdiction_codesField = value
            Me.RaisePropertyChanged("tax_jurisdiction_codes")
        End Set
    End Property

    ''' <summary>
    ''' Raised synchronously on whatever thread runs the setter, so a UI listener must marshal to
    ''' its own thread if the object is filled in the background. When no handler is attached,
    ''' RaiseEvent does nothing.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Protected so that a derived class can notify for properties it adds; every setter in this
    ''' class routes through here with its own name.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Serves as the element type of WsAvailabilityCheck.results and holds the figures for a single
''' material string. It has no status block of its own; problems are reported through the error and
''' info messages instead.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsAvailabilityCheckResult
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged

    Private materialField As String

    Private statusField As String

    ''' <summary>
    ''' Kept as free text with no format enforced here; any parsing of the date, and any assumption
    ''' about its format, is left to the caller.
    ''' </summary>
    Private dateField As String

    ''' <summary>
    ''' Quantities stay strings in this class, as does min_order_qty, so comparing them as text
    ''' gives the wrong order: "10" sorts before "9". Convert to a number before comparing or doing
    ''' arithmetic.
    ''' </summary>
    Private quantityField As String

    Private unitField As String

    Private min_order_qtyField As String

    Private delivery_unitField As String

    Private end_lead_timeField As String

    ''' <summary>
    ''' Error and info are separate single messages rather than a list; either one can be Nothing,
    ''' so check before dereferencing.
    ''' </summary>
    Private errorField As WsMessage

    Private infoField As WsMessage

    Public Property material() As String
        Get
            Return Me.materialField
        End Get
        Set
            Me.materialField = value
            Me.RaisePropertyChanged("material")
        End Set
    End Property

    Public Property status() As String
        Get
            Return Me.statusField
        End Get
        Set
            Me.statusField = value
            Me.RaisePropertyChanged("status")
        End Set
    End Property

    ''' <summary>
    ''' The brackets escape the keyword so the property can be named date. The notification string
    ''' below is "date" without brackets, matching the name that listeners and serialization see.
    ''' </summary>
    Public Property [date]() As String
        Get
            Return Me.dateField
        End Get
        Set
            Me.dateField = value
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

    Public Property unit() As String
        Get
            Return Me.unitField
        End Get
        Set
            Me.unitField = value
            Me.RaisePropertyChanged("unit")
        End Set
    End Property

    Public Property min_order_qty() As String
        Get
            Return Me.min_order_qtyField
        End Get
        Set
            Me.min_order_qtyField = value
            Me.RaisePropertyChanged("min_order_qty")
        End Set
    End Property

    Public Property delivery_unit() As String
        Get
            Return Me.delivery_unitField
        End Get
        Set
            Me.delivery_unitField = value
            Me.RaisePropertyChanged("delivery_unit")
        End Set
    End Property

    Public Property end_lead_time() As String
        Get
            Return Me.end_lead_timeField
        End Get
        Set
            Me.end_lead_timeField = value
            Me.RaisePropertyChanged("end_lead_time")
        End Set
    End Property

    ''' <summary>
    ''' Bracketed for the same keyword reason as date; the notified name is "error".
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

    Public Property info() As WsMessage
        Get
            Return Me.infoField
        End Get
        Set
            Me.infoField = value
            Me.RaisePropertyChanged("info")
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Same status block as WsTaxJurisdictionCodes, followed by the results array of
''' WsAvailabilityCheckResult records.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsAvailabilityCheck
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
    ''' Nothing until assigned; the array is handed out by reference, so element edits raise no
    ''' notification.
    ''' </summary>
    Private resultsField() As WsAvailabilityCheckResult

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

    ''' <summary>
    ''' Only replacing the whole array raises PropertyChanged("results"); changes to a result record
    ''' are reported by that record's own event, not by this class.
    ''' </summary>
    Public Property results() As WsAvailabilityCheckResult()
        Get
            Return Me.resultsField
        End Get
        Set
            Me.resultsField = value
            Me.RaisePropertyChanged("results")
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' The only class here with neither a status block nor nested types: just a material string and a
''' quantity string, both passed through untouched.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsMaterialIn
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged

    Private materialField As String

    ''' <summary>
    ''' The quantity is stored as given with no numeric check, so an empty or non-numeric string is
    ''' accepted and passed along.
    ''' </summary>
    Private quantityField As String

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
            Me.RaisePropertyChanged("quantity")
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Serves as the element type of WsOrderItem.schedule_lines; the date, quantity and unit are all
''' strings, with no pairing check between quantity and unit.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsScheduleLine
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged

    Private delivery_dateField As String

    Private quantityField As String

    Private unitField As String

    Public Property delivery_date() As String
        Get
            Return Me.delivery_dateField
        End Get
        Set
            Me.delivery_dateField = value
            Me.RaisePropertyChanged("delivery_date")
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

    Public Property unit() As String
        Get
            Return Me.unitField
        End Get
        Set
            Me.unitField = value
            Me.RaisePropertyChanged("unit")
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Serves as the element type of WsOrder.items. It mixes scalar fields with a single error, an
''' infos array, schedule lines and price infos, each of which can be Nothing independently of the
''' others.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsOrderItem
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' The item number fields are plain strings; nothing here keeps them unique or checks them
    ''' against each other.
    ''' </summary>
    Private ext_item_numberField As String

    Private item_numberField As String

    ''' <summary>
    ''' parent_item is not validated against the item_number of any other item in the order; any
    ''' link between items exists only in the values supplied.
    ''' </summary>
    Private parent_itemField As String

    Private materialField As String

    ''' <summary>
    ''' Stored separately from material, and this class does not keep the two in step; setting one
    ''' leaves the other unchanged.
    ''' </summary>
    Private entered_materialField As String

    Private quantityField As String

    Private unitField As String

    Private availabilityField As String

    ''' <summary>
    ''' A single error sits beside an array of infos, so code that reports problems must read both
    ''' shapes.
    ''' </summary>
    Private errorField As WsMessage

    Private infosField() As WsMessage

    Private schedule_linesField() As WsScheduleLine

    ''' <summary>
    ''' WsPriceInfo is used as the element type; this class only holds and returns the array
    ''' reference.
    ''' </summary>
    Private price_infosField() As WsPriceInfo

    Public Property ext_item_number() As String
        Get
            Return Me.ext_item_numberField
        End Get
        Set
            Me.ext_item_numberField = value
            Me.RaisePropertyChanged("ext_item_number")
        End Set
    End Property

    Public Property item_number() As String
        Get
            Return Me.item_numberField
        End Get
        Set
            Me.item_numberField = value
            Me.RaisePropertyChanged("item_number")
        End Set
    End Property

    Public Property parent_item() As String
        Get
            Return Me.parent_itemField
        End Get
        Set
            Me.parent_itemField = value
            Me.RaisePropertyChanged("parent_item")
        End Set
    End Property

    Public Property material() As String
        Get
            Return Me.materialField
        End Get
        Set
            Me.materialField = value
            Me.RaisePropertyChanged("material")
        End Set
    End Property

    Public Property entered_material() As String
        Get
            Return Me.entered_materialField
        End Get
        Set
            Me.entered_materialField = value
            Me.RaisePropertyChanged("entered_material")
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

    Public Property unit() As String
        Get
            Return Me.unitField
        End Get
        Set
            Me.unitField = value
            Me.RaisePropertyChanged("unit")
        End Set
    End Property

    Public Property availability() As String
        Get
            Return Me.availabilityField
        End Get
        Set
            Me.availabilityField = value
            Me.RaisePropertyChanged("availability")
        End Set
    End Property

    ''' <summary>
    ''' Bracketed because error is a keyword; the notification string is "error".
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

    Public Property schedule_lines() As WsScheduleLine()
        Get
            Return Me.schedule_linesField
        End Get
        Set
            Me.schedule_linesField = value
            Me.RaisePropertyChanged("schedule_lines")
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

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Serves as the header part of WsOrder, holding the document number, the currency, and
''' header-level message and price arrays.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsOrderHeader
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged

    Private doc_numberField As String

    ''' <summary>
    ''' Currency is a free string with no check against any code list, and nothing here relates it
    ''' to the price infos that sit beside it.
    ''' </summary>
    Private currencyField As String

    Private infosField() As WsMessage

    Private price_infosField() As WsPriceInfo

    Public Property doc_number() As String
        Get
            Return Me.doc_numberField
        End Get
        Set
            Me.doc_numberField = value
            Me.RaisePropertyChanged("doc_number")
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

    Public Property infos() As WsMessage()
        Get
            Return Me.infosField
        End Get
        Set
            Me.infosField = value
            Me.RaisePropertyChanged("infos")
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

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Same status block as the other two top-level classes, plus a header object and an items array
''' that together hold the order payload.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsOrder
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
    ''' Can be Nothing; code should check it before reading doc_number or currency from it.
    ''' </summary>
    Private headerField As WsOrderHeader

    ''' <summary>
    ''' Holds Nothing until assigned; an empty array and Nothing are distinct values here, so check
    ''' for both.
    ''' </summary>
    Private itemsField() As WsOrderItem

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

    Public Property header() As WsOrderHeader
        Get
            Return Me.headerField
        End Get
        Set
            Me.headerField = value
            Me.RaisePropertyChanged("header")
        End Set
    End Property

    ''' <summary>
    ''' Assigning a new array raises PropertyChanged("items"). Adding or changing an item inside the
    ''' existing array raises nothing at this level, though each WsOrderItem still notifies for its
    ''' own property setters.
    ''' </summary>
    Public Property items() As WsOrderItem()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
            Me.RaisePropertyChanged("items")
        End Set
    End Property

    ''' <summary>
    ''' Each class declares its own event and raiser instead of inheriting them, so a listener must
    ''' subscribe to every nested object it wants to follow; a WsOrder handler does not hear changes
    ''' made inside its header or items.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' A new PropertyChangedEventArgs is allocated on each raise, including raises that repeat
        ' a value the field already held.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
