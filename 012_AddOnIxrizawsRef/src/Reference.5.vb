' WsOrderHeaderIn, WsAddress and WsCustomerDataIn of this service reference, joined from 016's wsRef/Reference.cs
' (the one copy built; its WsUserIn is the one in Reference.vb).
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>
Public Class WsOrderHeaderIn
    Public Property catalog_id As String
    Public Property process_type As String
    Public Property sold_to As String
    Public Property ship_to As String
    Public Property po_number As String
    Public Property shipping_method As String
    Public Property freight As String
    Public Property freight_discount As String
    Public Property header_discount As String
    Public Property coupon As String
    Public Property sales_area As String
    Public Property doc_type As String
    Public Property condition_type_price As String
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>
Public Class WsCustomerDataIn
    Public Property assigned_to_sold_to As String
    Public Property partner_function As String
    Public Property set_as_default As String
    Public Property catalog_id As String
    Public Property delivering_plant As String
End Class

<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>
Public Class WsAddress
    Public Property name1 As String
    Public Property name2 As String
    Public Property street1 As String
    Public Property street2 As String
    Public Property postal_code As String
    Public Property city As String
    Public Property state_or_region As String
    Public Property country As String
    Public Property phone As String
    Public Property tax_jurisdiction_code As String
    Public Property vat_number As String
    Public Property cell_phone As String
    Public Property county As String
End Class
