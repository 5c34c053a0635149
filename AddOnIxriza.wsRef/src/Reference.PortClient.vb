' Declares a SOAP-serialized order line type and a WCF client proxy for the B2bWsB2bWsPort service
' contract. WsOrderItemIn holds eight string values, and each property setter stores its value and
' then raises PropertyChanged. An array of these items is one argument of OrderCreate.
' B2bWsB2bWsPortClient inherits ClientBase and passes each operation's arguments unchanged to the
' shared channel that ClientBase builds from the endpoint chosen in the constructor. Each of the
' fifteen operations has a blocking form and a Task-returning form, and all of them take ws_id and
' token as their first two arguments.
Imports System.ComponentModel
Imports System.ServiceModel
Imports System.Xml.Serialization



''' <summary>
''' Serializable, with SoapType placing the type under the urn:ActionWebService namespace for
''' SOAP-encoded serialization. Every value is a String, including quantity and prices, so the
''' caller must format numbers as text before assigning them.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:ActionWebService")>  _
Public Class WsOrderItemIn
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' The private fields back the public properties one to one, and only the property setters
    ''' write to them, so each change to a field goes through a notification.
    ''' </summary>
    Private ext_item_numberField As String
    
    Private materialField As String
    
    ''' <summary>
    ''' Quantity is held as text with no parsing or range check here, so values such as "0", "-3" or
    ''' "" reach the service exactly as set.
    ''' </summary>
    Private quantityField As String
    
    Private referenceField As String
    
    ''' <summary>
    ''' List price and item discount are also plain strings, so their decimal separator and
    ''' precision are whatever the caller wrote.
    ''' </summary>
    Private list_priceField As String
    
    Private item_discountField As String
    
    Private couponField As String
    
    Private characteristicsField As String
    
    Public Property ext_item_number() As String
        Get
            Return Me.ext_item_numberField
        End Get
        Set
            ' The value is stored before the event is raised, so a handler that reads
            ' ext_item_number sees the new value. The event also fires when the same value is
            ' assigned again, because no comparison is made.
            Me.ext_item_numberField = value
            Me.RaisePropertyChanged("ext_item_number")
        End Set
    End Property
    
    Public Property material() As String
        Get
            Return Me.materialField
        End Get
        Set
            Me.materialField = value
            ' The name passed to RaisePropertyChanged is a literal string that must match the
            ' property name exactly. If the property is renamed, this string must be changed too,
            ' or bound listeners will not react.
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
    
    Public Property reference() As String
        Get
            Return Me.referenceField
        End Get
        Set
            Me.referenceField = value
            Me.RaisePropertyChanged("reference")
        End Set
    End Property
    
    Public Property list_price() As String
        Get
            Return Me.list_priceField
        End Get
        Set
            Me.list_priceField = value
            Me.RaisePropertyChanged("list_price")
        End Set
    End Property
    
    Public Property item_discount() As String
        Get
            Return Me.item_discountField
        End Get
        Set
            Me.item_discountField = value
            Me.RaisePropertyChanged("item_discount")
        End Set
    End Property
    
    Public Property coupon() As String
        Get
            Return Me.couponField
        End Get
        Set
            Me.couponField = value
            Me.RaisePropertyChanged("coupon")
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
    ''' The event is Nothing until a handler subscribes, and VB's RaiseEvent does nothing in that
    ''' case. Setters therefore work the same with or without listeners.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Protected, so a derived class can raise the notification for its own properties. It builds a
    ''' new PropertyChangedEventArgs on every call and passes this instance as the sender.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' Handlers run synchronously on the thread that called the setter, before the setter
        ' returns.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' The DebuggerStepThrough attribute makes the debugger step over these forwarding members. The
''' class implements the contract by delegating each method to ClientBase's Channel, which all calls
''' on one instance share.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
Public Class B2bWsB2bWsPortClient
    Inherits System.ServiceModel.ClientBase(Of AddOnIxriza.wsRef.B2bWsB2bWsPort)
    Implements AddOnIxriza.wsRef.B2bWsB2bWsPort
    
    ''' <summary>
    ''' Reads the endpoint settings for the contract from the application configuration.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Selects a named endpoint element from configuration, so the same contract can be aimed at
    ''' different configured endpoints.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub
    
    ''' <summary>
    ''' Takes the binding and settings from the named configuration entry but replaces its address
    ''' with the given string.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Needs no configuration at all: the caller supplies both the binding and the address in code.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Sends the header and the whole items array in one request and returns the WsOrder reply.
    ''' Each WsOrderItemIn is serialized through its public properties, so the strings set on them
    ''' are what the service receives.
    ''' </summary>
    Public Function OrderCreate(ByVal ws_id As String, ByVal token As String, ByVal header As AddOnGalviZa.wsRef.WsOrderHeaderIn, ByVal items() As AddOnIxriza.wsRef.WsOrderItemIn) As AddOnIxriza.wsRef.WsOrder Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.OrderCreate
        ' Every method uses the same MyBase.Channel. Under standard WCF behaviour, once that
        ' channel faults later calls fail, and the client must be discarded and a new instance
        ' created.
        Return MyBase.Channel.OrderCreate(ws_id, token, header, items)
    End Function
    
    ''' <summary>
    ''' Starts the same operation without blocking. Awaiting the returned task gives the WsOrder
    ''' that the blocking form would have returned.
    ''' </summary>
    Public Function OrderCreateAsync(ByVal ws_id As String, ByVal token As String, ByVal header As AddOnGalviZa.wsRef.WsOrderHeaderIn, ByVal items() As AddOnIxriza.wsRef.WsOrderItemIn) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WsOrder) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.OrderCreateAsync
        Return MyBase.Channel.OrderCreateAsync(ws_id, token, header, items)
    End Function
    
    ''' <summary>
    ''' Sends an array of WsMaterialIn together with catalog_id and default_language, and returns a
    ''' single WsAvailabilityCheck for the whole request.
    ''' </summary>
    Public Function GetMaterialsAvailability(ByVal ws_id As String, ByVal token As String, ByVal materials() As AddOnIxriza.wsRef.WsMaterialIn, ByVal catalog_id As String, ByVal default_language As String) As AddOnIxriza.wsRef.WsAvailabilityCheck Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.GetMaterialsAvailability
        Return MyBase.Channel.GetMaterialsAvailability(ws_id, token, materials, catalog_id, default_language)
    End Function
    
    Public Function GetMaterialsAvailabilityAsync(ByVal ws_id As String, ByVal token As String, ByVal materials() As AddOnIxriza.wsRef.WsMaterialIn, ByVal catalog_id As String, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WsAvailabilityCheck) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.GetMaterialsAvailabilityAsync
        Return MyBase.Channel.GetMaterialsAvailabilityAsync(ws_id, token, materials, catalog_id, default_language)
    End Function
    
    ''' <summary>
    ''' Takes nine string arguments in a fixed order, so swapping two of them still compiles but
    ''' sends the wrong data. out_of_city is text rather than a Boolean, and its accepted values are
    ''' decided by the service.
    ''' </summary>
    Public Function GetTaxJurisdictionCodes(ByVal ws_id As String, ByVal token As String, ByVal country As String, ByVal zip_code As String, ByVal city As String, ByVal state As String, ByVal county As String, ByVal out_of_city As String, ByVal default_language As String) As AddOnIxriza.wsRef.WsTaxJurisdictionCodes Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.GetTaxJurisdictionCodes
        Return MyBase.Channel.GetTaxJurisdictionCodes(ws_id, token, country, zip_code, city, state, county, out_of_city, default_language)
    End Function
    
    Public Function GetTaxJurisdictionCodesAsync(ByVal ws_id As String, ByVal token As String, ByVal country As String, ByVal zip_code As String, ByVal city As String, ByVal state As String, ByVal county As String, ByVal out_of_city As String, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WsTaxJurisdictionCodes) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.GetTaxJurisdictionCodesAsync
        Return MyBase.Channel.GetTaxJurisdictionCodesAsync(ws_id, token, country, zip_code, city, state, county, out_of_city, default_language)
    End Function
    
    ''' <summary>
    ''' AddMaterialsToCart and AddMaterialsToReturn take the same WsCartMaterialIn array and both
    ''' return WebServiceResult. They differ only in which contract operation the channel invokes.
    ''' </summary>
    Public Function AddMaterialsToCart(ByVal ws_id As String, ByVal token As String, ByVal materials() As AddOnIxriza.wsRef.WsCartMaterialIn, ByVal default_language As String) As AddOnIxriza.wsRef.WebServiceResult Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.AddMaterialsToCart
        Return MyBase.Channel.AddMaterialsToCart(ws_id, token, materials, default_language)
    End Function
    
    Public Function AddMaterialsToCartAsync(ByVal ws_id As String, ByVal token As String, ByVal materials() As AddOnIxriza.wsRef.WsCartMaterialIn, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WebServiceResult) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.AddMaterialsToCartAsync
        Return MyBase.Channel.AddMaterialsToCartAsync(ws_id, token, materials, default_language)
    End Function
    
    ''' <summary>
    ''' Check the method name when choosing between the cart and return operations, because the
    ''' signatures are identical and a mix-up will not be caught at compile time.
    ''' </summary>
    Public Function AddMaterialsToReturn(ByVal ws_id As String, ByVal token As String, ByVal materials() As AddOnIxriza.wsRef.WsCartMaterialIn, ByVal default_language As String) As AddOnIxriza.wsRef.WebServiceResult Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.AddMaterialsToReturn
        Return MyBase.Channel.AddMaterialsToReturn(ws_id, token, materials, default_language)
    End Function
    
    Public Function AddMaterialsToReturnAsync(ByVal ws_id As String, ByVal token As String, ByVal materials() As AddOnIxriza.wsRef.WsCartMaterialIn, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WebServiceResult) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.AddMaterialsToReturnAsync
        Return MyBase.Channel.AddMaterialsToReturnAsync(ws_id, token, materials, default_language)
    End Function
    
    ''' <summary>
    ''' Uses the same WsMaterialIn input type as GetMaterialsAvailability but without catalog_id,
    ''' and returns WsMaterialsInfo.
    ''' </summary>
    Public Function GetMaterialsInfo(ByVal ws_id As String, ByVal token As String, ByVal materials() As AddOnIxriza.wsRef.WsMaterialIn, ByVal default_language As String) As AddOnIxriza.wsRef.WsMaterialsInfo Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.GetMaterialsInfo
        Return MyBase.Channel.GetMaterialsInfo(ws_id, token, materials, default_language)
    End Function
    
    Public Function GetMaterialsInfoAsync(ByVal ws_id As String, ByVal token As String, ByVal materials() As AddOnIxriza.wsRef.WsMaterialIn, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WsMaterialsInfo) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.GetMaterialsInfoAsync
        Return MyBase.Channel.GetMaterialsInfoAsync(ws_id, token, materials, default_language)
    End Function
    
    ''' <summary>
    ''' Sends user_id and password with two redirect URL strings and returns the WsUser the service
    ''' produces. The client adds nothing to the arguments.
    ''' </summary>
    Public Function RemoteLogin(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal default_language As String, ByVal redirect_url_1 As String, ByVal redirect_url_2 As String) As AddOnIxriza.wsRef.WsUser Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.RemoteLogin
        Return MyBase.Channel.RemoteLogin(ws_id, token, user_id, password, default_language, redirect_url_1, redirect_url_2)
    End Function
    
    Public Function RemoteLoginAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal default_language As String, ByVal redirect_url_1 As String, ByVal redirect_url_2 As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WsUser) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.RemoteLoginAsync
        Return MyBase.Channel.RemoteLoginAsync(ws_id, token, user_id, password, default_language, redirect_url_1, redirect_url_2)
    End Function
    
    ''' <summary>
    ''' Returns a WsUser for the given user_id; the reset question is expected to be read from it
    ''' before ResetUserPassword is called with an answer.
    ''' </summary>
    Public Function GetUserResetPasswordQuestion(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal default_language As String) As AddOnIxriza.wsRef.WsUser Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.GetUserResetPasswordQuestion
        Return MyBase.Channel.GetUserResetPasswordQuestion(ws_id, token, user_id, default_language)
    End Function
    
    Public Function GetUserResetPasswordQuestionAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WsUser) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.GetUserResetPasswordQuestionAsync
        Return MyBase.Channel.GetUserResetPasswordQuestionAsync(ws_id, token, user_id, default_language)
    End Function
    
    ''' <summary>
    ''' Sends the answer exactly as given, with no trimming or case change, and reports the outcome
    ''' in WebServiceResult.
    ''' </summary>
    Public Function ResetUserPassword(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal answer As String, ByVal default_language As String) As AddOnIxriza.wsRef.WebServiceResult Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.ResetUserPassword
        Return MyBase.Channel.ResetUserPassword(ws_id, token, user_id, answer, default_language)
    End Function
    
    Public Function ResetUserPasswordAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal answer As String, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WebServiceResult) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.ResetUserPasswordAsync
        Return MyBase.Channel.ResetUserPasswordAsync(ws_id, token, user_id, answer, default_language)
    End Function
    
    ''' <summary>
    ''' password and confirm_password are both forwarded without being compared here, so any check
    ''' that they match happens in the service.
    ''' </summary>
    Public Function ChangeUserPassword(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal confirm_password As String, ByVal default_language As String) As AddOnIxriza.wsRef.WebServiceResult Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.ChangeUserPassword
        Return MyBase.Channel.ChangeUserPassword(ws_id, token, user_id, password, confirm_password, default_language)
    End Function
    
    Public Function ChangeUserPasswordAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal confirm_password As String, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WebServiceResult) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.ChangeUserPasswordAsync
        Return MyBase.Channel.ChangeUserPasswordAsync(ws_id, token, user_id, password, confirm_password, default_language)
    End Function
    
    ''' <summary>
    ''' Stores a question_id and question_answer pair for the user, which the service uses when
    ''' ResetUserPassword is later called.
    ''' </summary>
    Public Function SetUserResetPasswordQuestion(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal question_id As String, ByVal question_answer As String, ByVal default_language As String) As AddOnIxriza.wsRef.WebServiceResult Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.SetUserResetPasswordQuestion
        Return MyBase.Channel.SetUserResetPasswordQuestion(ws_id, token, user_id, question_id, question_answer, default_language)
    End Function
    
    Public Function SetUserResetPasswordQuestionAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal question_id As String, ByVal question_answer As String, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WebServiceResult) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.SetUserResetPasswordQuestionAsync
        Return MyBase.Channel.SetUserResetPasswordQuestionAsync(ws_id, token, user_id, question_id, question_answer, default_language)
    End Function
    
    ''' <summary>
    ''' Sends the arguments of ChangeUserPassword and SetUserResetPasswordQuestion together as one
    ''' request, taking eight arguments in total.
    ''' </summary>
    Public Function ChangeUserPasswordAndResetQuestion(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal confirm_password As String, ByVal question_id As String, ByVal question_answer As String, ByVal default_language As String) As AddOnIxriza.wsRef.WebServiceResult Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.ChangeUserPasswordAndResetQuestion
        Return MyBase.Channel.ChangeUserPasswordAndResetQuestion(ws_id, token, user_id, password, confirm_password, question_id, question_answer, default_language)
    End Function
    
    Public Function ChangeUserPasswordAndResetQuestionAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal password As String, ByVal confirm_password As String, ByVal question_id As String, ByVal question_answer As String, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WebServiceResult) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.ChangeUserPasswordAndResetQuestionAsync
        Return MyBase.Channel.ChangeUserPasswordAndResetQuestionAsync(ws_id, token, user_id, password, confirm_password, question_id, question_answer, default_language)
    End Function
    
    ''' <summary>
    ''' Needs only the credentials and a language and returns a WsSummary.
    ''' </summary>
    Public Function GetSummary(ByVal ws_id As String, ByVal token As String, ByVal default_language As String) As AddOnIxriza.wsRef.WsSummary Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.GetSummary
        Return MyBase.Channel.GetSummary(ws_id, token, default_language)
    End Function
    
    Public Function GetSummaryAsync(ByVal ws_id As String, ByVal token As String, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WsSummary) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.GetSummaryAsync
        Return MyBase.Channel.GetSummaryAsync(ws_id, token, default_language)
    End Function
    
    ''' <summary>
    ''' Sends a user object, a customer address and customer data together. action and maintain_user
    ''' are free strings whose accepted values are decided by the service, not checked by this
    ''' client.
    ''' </summary>
    Public Function MaintainCustomerAndUser(ByVal ws_id As String, ByVal token As String, ByVal user As AddOnIxriza.wsRef.WsUserIn, ByVal customer_address As AddOnGalviZa.wsRef.WsAddress, ByVal customer_data As AddOnGalviZa.wsRef.WsCustomerDataIn, ByVal action As String, ByVal customer_number As String, ByVal maintain_user As String) As AddOnIxriza.wsRef.WebServiceResult Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.MaintainCustomerAndUser
        Return MyBase.Channel.MaintainCustomerAndUser(ws_id, token, user, customer_address, customer_data, action, customer_number, maintain_user)
    End Function
    
    Public Function MaintainCustomerAndUserAsync(ByVal ws_id As String, ByVal token As String, ByVal user As AddOnIxriza.wsRef.WsUserIn, ByVal customer_address As AddOnGalviZa.wsRef.WsAddress, ByVal customer_data As AddOnGalviZa.wsRef.WsCustomerDataIn, ByVal action As String, ByVal customer_number As String, ByVal maintain_user As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WebServiceResult) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.MaintainCustomerAndUserAsync
        Return MyBase.Channel.MaintainCustomerAndUserAsync(ws_id, token, user, customer_address, customer_data, action, customer_number, maintain_user)
    End Function
    
    ''' <summary>
    ''' Returns a WebServiceResult for the given user_id rather than a Boolean, so the caller must
    ''' read the result object to tell whether the user exists.
    ''' </summary>
    Public Function CheckForExistingUser(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal default_language As String) As AddOnIxriza.wsRef.WebServiceResult Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.CheckForExistingUser
        Return MyBase.Channel.CheckForExistingUser(ws_id, token, user_id, default_language)
    End Function
    
    ''' <summary>
    ''' The last Task-returning wrapper. Like the others, it passes its arguments through unchanged,
    ''' and any fault shows up when the task is awaited.
    ''' </summary>
    Public Function CheckForExistingUserAsync(ByVal ws_id As String, ByVal token As String, ByVal user_id As String, ByVal default_language As String) As System.Threading.Tasks.Task(Of AddOnIxriza.wsRef.WebServiceResult) Implements AddOnIxriza.wsRef.B2bWsB2bWsPort.CheckForExistingUserAsync
        Return MyBase.Channel.CheckForExistingUserAsync(ws_id, token, user_id, default_language)
    End Function
End Class
