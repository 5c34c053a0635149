' Declares the client-side WCF service contract for a SOAP service in the urn:ActionWebService
' namespace. The operations cover orders, material availability and details, cart and return
' lists, tax jurisdiction lookup, user login and password upkeep, account summaries and customer
' maintenance. Each operation is declared twice: a blocking method that carries the serializer
' format and known types, and a Task-returning method with the same Action that WCF folds into the
' same operation. Every call starts with ws_id and token, so a caller needs both before any
' request. A channel or client typed on this interface turns each call into one RPC/encoded
' request and reads the reply into the declared return type.
Option Strict On
Option Explicit On



''' <summary>
''' Namespace is the XML namespace written on the RPC wrapper element of every request, so it must
''' match what the service expects or no operation will be recognized. ConfigurationName is the
''' contract name an endpoint in the application configuration must name; it does not follow the
''' interface name. Renaming the interface leaves endpoint lookup working, but changing this string
''' means updating the configuration too.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(Namespace:="urn:ActionWebService", ConfigurationName:="wsRef.B2bWsB2bWsPort")>  _
Public Interface B2bWsB2bWsPort
    
    ''' <summary>
    ''' Rpc style wraps the body in an element named after the operation, with one child per
    ''' parameter in declared order. A call therefore produces an OrderCreate element holding ws_id,
    ''' token, header and items, and renaming a parameter changes the message. Encoded use writes
    ''' xsi:type on values and SOAP-encoded arrays, so the serializer must be able to resolve every
    ''' type that may appear by type name; that is why the same thirteen known types are listed on
    ''' each blocking operation. SupportFaults lets a SOAP fault reach the caller as a
    ''' FaultException.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/OrderCreate", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function OrderCreate(ByVal ws_id As String, ByVal token As String, ByVal header As WsOrderHeaderIn, ByVal items() As WsOrderItemIn) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WsOrder
    
    ''' <summary>
    ''' The Action is identical to OrderCreate's, which is how WCF pairs this Task-based method with
    ''' the blocking one into a single operation. The Rpc/Encoded format and known types on the
    ''' blocking method therefore govern this variant as well, even though they are not repeated
    ''' here. If either Action string changes, the other must change with it, or the pair splits
    ''' into two operations with different formats. A fault or transport error surfaces when the
    ''' returned task is awaited.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/OrderCreate", ReplyAction:="*")> _
    Function OrderCreateAsync(ByVal ws_id As String, ByVal token As String, ByVal header As WsOrderHeaderIn, ByVal items() As WsOrderItemIn) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WsOrder)
    
    ''' <summary>
    ''' Sends an array of WsMaterialIn together with catalog_id and default_language, and reads back
    ''' one WsAvailabilityCheck. The MessageParameter on the return type names the reply's result
    ''' element "return" instead of the WCF default, which would be GetMaterialsAvailabilityResult.
    ''' If that name is altered, the client looks for an element the service does not send. As with
    ''' every operation here, ws_id and token are the first two parts.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/GetMaterialsAvailability", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function GetMaterialsAvailability(ByVal ws_id As String, ByVal token As String, ByVal materials() As WsMaterialIn, ByVal catalog_id As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WsAvailabilityCheck
    
    ''' <summary>
    ''' This is the awaitable twin of GetMaterialsAvailability and takes the same five parameters in
    ''' the same order. Because both methods share one Action, they map to one operation and use the
    ''' encoded format declared on the blocking method. The task resolves to the WsAvailabilityCheck
    ''' read from the "return" element.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/GetMaterialsAvailability", ReplyAction:="*")> _
    Function GetMaterialsAvailabilityAsync(ByVal ws_id As String, ByVal token As String, ByVal materials() As WsMaterialIn, ByVal catalog_id As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WsAvailabilityCheck)
    
    ''' <summary>
    ''' All nine parameters are strings, sent as sibling elements in the order declared: the two
    ''' access values, then country, zip_code, city, state, county, out_of_city and
    ''' default_language. out_of_city is typed as String rather than Boolean, so the caller must
    ''' supply whatever text the service accepts. Nothing here converts or validates it.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/GetTaxJurisdictionCodes", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function GetTaxJurisdictionCodes(ByVal ws_id As String, ByVal token As String, ByVal country As String, ByVal zip_code As String, ByVal city As String, ByVal state As String, ByVal county As String, ByVal out_of_city As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WsTaxJurisdictionCodes
    
    ''' <summary>
    ''' This is the Task form of GetTaxJurisdictionCodes and yields the same WsTaxJurisdictionCodes.
    ''' Any added, removed or reordered parameter must be mirrored in the blocking method. Both
    ''' describe one operation under one Action, so their parameter lists must agree.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/GetTaxJurisdictionCodes", ReplyAction:="*")> _
    Function GetTaxJurisdictionCodesAsync(ByVal ws_id As String, ByVal token As String, ByVal country As String, ByVal zip_code As String, ByVal city As String, ByVal state As String, ByVal county As String, ByVal out_of_city As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WsTaxJurisdictionCodes)
    
    ''' <summary>
    ''' Sends an array of WsCartMaterialIn with default_language. The result is WebServiceResult,
    ''' the return type shared by eight of the fifteen operations in this contract. Under encoded
    ''' use the array goes out as a SOAP-encoded array whose items carry their type, which relies on
    ''' WsCartMaterialIn being in the known-type list above.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/AddMaterialsToCart", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function AddMaterialsToCart(ByVal ws_id As String, ByVal token As String, ByVal materials() As WsCartMaterialIn, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WebServiceResult
    
    ''' <summary>
    ''' This is the awaitable counterpart of AddMaterialsToCart, paired with it through the shared
    ''' Action. The task completes with the WebServiceResult once the reply has been deserialized.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/AddMaterialsToCart", ReplyAction:="*")> _
    Function AddMaterialsToCartAsync(ByVal ws_id As String, ByVal token As String, ByVal materials() As WsCartMaterialIn, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WebServiceResult)
    
    ''' <summary>
    ''' The parameter list and return type are identical to AddMaterialsToCart's. Only the Action
    ''' and the wrapper element name differ, so calling the wrong one of the two compiles without
    ''' complaint and sends the materials to the other operation.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/AddMaterialsToReturn", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function AddMaterialsToReturn(ByVal ws_id As String, ByVal token As String, ByVal materials() As WsCartMaterialIn, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WebServiceResult
    
    ''' <summary>
    ''' This is the Task form of AddMaterialsToReturn; it shares that method's Action, parameters
    ''' and encoded format. Do not confuse it with AddMaterialsToCartAsync, which has the same
    ''' signature.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/AddMaterialsToReturn", ReplyAction:="*")> _
    Function AddMaterialsToReturnAsync(ByVal ws_id As String, ByVal token As String, ByVal materials() As WsCartMaterialIn, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WebServiceResult)
    
    ''' <summary>
    ''' Takes the same WsMaterialIn array as GetMaterialsAvailability, but without catalog_id, and
    ''' returns WsMaterialsInfo. Because the element type matches, one array built by a caller can
    ''' feed both requests.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/GetMaterialsInfo", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function GetMaterialsInfo(ByVal ws_id As String, ByVal token As String, ByVal materials() As WsMaterialIn, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WsMaterialsInfo
    
    ''' <summary>
    ''' This is the awaitable version of GetMaterialsInfo and relies on the format attributes of its
    ''' blocking twin through the shared Action. It yields the WsMaterialsInfo from the reply's
    ''' "return" element.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/GetMaterialsInfo", ReplyAction:="*")> _
    Function GetMaterialsInfoAsync(ByVal ws_id As String, ByVal token As String, ByVal materials() As WsMaterialIn, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WsMaterialsInfo)
    
    ''' <summary>
    ''' Seven string parts follow the usual ws_id and token: user_id, password, default_language and
    ''' two redirect URLs, in that order. The reply is a WsUser, the same return type as
    ''' GetUserResetPasswordQuestion. The contract holds no logic of its own, so anything done with
    ''' the URLs happens on the service side.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/RemoteLogin", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function RemoteLogin(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal default_language As String, ByVal redirect_url_1 As String, ByVal redirect_url_2 As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WsUser
    
    ''' <summary>
    ''' This is the Task-returning form of RemoteLogin; its parameter order must stay in step with
    ''' the blocking method. Both methods serialize into the same RemoteLogin wrapper element.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/RemoteLogin", ReplyAction:="*")> _
    Function RemoteLoginAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal default_language As String, ByVal redirect_url_1 As String, ByVal redirect_url_2 As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WsUser)
    
    ''' <summary>
    ''' Sends user_id and default_language and returns a WsUser rather than a plain result object.
    ''' The caller reads the question from that user record before calling ResetUserPassword.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/GetUserResetPasswordQuestion", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function GetUserResetPasswordQuestion(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WsUser
    
    ''' <summary>
    ''' This is the awaitable pair of GetUserResetPasswordQuestion under the same Action and format.
    ''' The task resolves to the WsUser from the reply.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/GetUserResetPasswordQuestion", ReplyAction:="*")> _
    Function GetUserResetPasswordQuestionAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WsUser)
    
    ''' <summary>
    ''' Sends the caller's answer for user_id as a plain string part and returns a WebServiceResult.
    ''' Any outcome of the check comes back inside that result or as a fault, not from logic in this
    ''' interface.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/ResetUserPassword", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function ResetUserPassword(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal answer As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WebServiceResult
    
    ''' <summary>
    ''' This is the Task variant of ResetUserPassword with the same five parameters. It is tied to
    ''' the blocking method by the shared Action, so their parameter lists must agree.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/ResetUserPassword", ReplyAction:="*")> _
    Function ResetUserPasswordAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal answer As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WebServiceResult)
    
    ''' <summary>
    ''' password and confirm_password travel as two separate parts. No code here compares them, so
    ''' whatever check exists is left to the caller or the service. Swapping their positions in the
    ''' signature would also swap their element names on the wire.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/ChangeUserPassword", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function ChangeUserPassword(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal confirm_password As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WebServiceResult
    
    ''' <summary>
    ''' This is the awaitable form of ChangeUserPassword and shares its Action and encoded format.
    ''' It completes with the service's WebServiceResult.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/ChangeUserPassword", ReplyAction:="*")> _
    Function ChangeUserPasswordAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal confirm_password As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WebServiceResult)
    
    ''' <summary>
    ''' question_id is typed as String, not a number, so the identifier is passed through exactly as
    ''' text. question_answer follows it, then default_language, and the operation returns
    ''' WebServiceResult.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/SetUserResetPasswordQuestion", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function SetUserResetPasswordQuestion(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal question_id As String, ByVal question_answer As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WebServiceResult
    
    ''' <summary>
    ''' This is the Task counterpart of SetUserResetPasswordQuestion, under the same Action and the
    ''' same six parameters.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/SetUserResetPasswordQuestion", ReplyAction:="*")> _
    Function SetUserResetPasswordQuestionAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal question_id As String, ByVal question_answer As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WebServiceResult)
    
    ''' <summary>
    ''' Combines the parts of ChangeUserPassword and SetUserResetPasswordQuestion into one request
    ''' of eight strings. Their order is ws_id, token, user_id, password, confirm_password,
    ''' question_id, question_answer and default_language. Both changes go out in a single call, so
    ''' one WebServiceResult or fault covers them together.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/ChangeUserPasswordAndResetQuestion", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function ChangeUserPasswordAndResetQuestion(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal confirm_password As String, ByVal question_id As String, ByVal question_answer As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WebServiceResult
    
    ''' <summary>
    ''' This is the awaitable form of ChangeUserPasswordAndResetQuestion; its eight-parameter order
    ''' must match the blocking method exactly. Both share the one Action.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/ChangeUserPasswordAndResetQuestion", ReplyAction:="*")> _
    Function ChangeUserPasswordAndResetQuestionAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal confirm_password As String, ByVal question_id As String, ByVal question_answer As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WebServiceResult)
    
    ''' <summary>
    ''' Takes only the three parts common to most operations: ws_id, token and default_language. It
    ''' returns a WsSummary, and the whole reply is read from the single "return" element.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/GetSummary", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function GetSummary(ByVal ws_id As String, ByVal token As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WsSummary
    
    ''' <summary>
    ''' This is the Task variant of GetSummary under the same Action and Rpc/Encoded format. It
    ''' yields the same WsSummary.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/GetSummary", ReplyAction:="*")> _
    Function GetSummaryAsync(ByVal ws_id As String, ByVal token As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WsSummary)
    
    ''' <summary>
    ''' Sends three complex objects (WsUserIn, WsAddress and WsCustomerDataIn) and three strings:
    ''' action, customer_number and maintain_user. It is one of only two operations without
    ''' default_language. The three object types are absent from the known-type list, yet they still
    ''' serialize, because a declared parameter type is always known to the serializer. The list
    ''' only matters for types that appear by xsi:type without being declared.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/MaintainCustomerAndUser", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function MaintainCustomerAndUser(ByVal ws_id As String, ByVal token As String, ByVal user As WsUserIn, ByVal customer_address As WsAddress, ByVal customer_data As WsCustomerDataIn, ByVal action As String, ByVal customer_number As String, ByVal maintain_user As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WebServiceResult
    
    ''' <summary>
    ''' This is the awaitable version of MaintainCustomerAndUser, joined to it by the shared Action.
    ''' The object parameters are serialized by the format of the blocking method.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/MaintainCustomerAndUser", ReplyAction:="*")> _
    Function MaintainCustomerAndUserAsync(ByVal ws_id As String, ByVal token As String, ByVal user As WsUserIn, ByVal customer_address As WsAddress, ByVal customer_data As WsCustomerDataIn, ByVal action As String, ByVal customer_number As String, ByVal maintain_user As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WebServiceResult)
    
    ''' <summary>
    ''' Sends user_id and default_language and answers with WebServiceResult. It is the last of the
    ''' eight operations that return that shared type.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/CheckForExistingUser", ReplyAction:="*"), _
     System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryDelivery)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummaryOpenItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsSummarySalesdoc)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsCartMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsTaxJurisdictionCodesTaxJurisdictionCode)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsAvailabilityCheckResult)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsMaterialIn)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsScheduleLine)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItem)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsPriceInfo)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(WsOrderItemIn))> _
    Function CheckForExistingUser(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WebServiceResult
    
    ''' <summary>
    ''' This is the Task form of CheckForExistingUser and completes the pairing of each blocking
    ''' operation with an awaitable one under an identical Action.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="/b2b_ws/api/CheckForExistingUser", ReplyAction:="*")> _
    Function CheckForExistingUserAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal default_language As String) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> System.Threading.Tasks.Task(Of WebServiceResult)
    
End Interface
