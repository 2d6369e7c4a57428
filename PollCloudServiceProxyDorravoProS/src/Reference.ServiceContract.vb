' Declares the client-side WCF contract for one remote endpoint, together with the login-state
' enumeration that its login operations exchange. A channel or client built on
' IDorravoCloudService turns each call into a SOAP message whose Action header comes from the
' OperationContract attribute, and the matching ReplyAction names the answer. The operations fall
' into login, license, subscription and polling groups. The authenticate and join operations
' return a Credential, which is the type that every IPollCloudService operation and three
' subscription e-mail operations take as their first argument. Session, template, polling and
' report operations are keyed by strings, and reports are created and read in separate calls, with
' GetReportHeaders returning ReportHeader items for a session key. Because Option Strict is On,
' conversions between LoginLoginStateEnumeration and Integer must be written explicitly.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization


''' <summary>
''' The serializer matches this enum by the Name and Namespace in DataContractAttribute, not by its
''' Visual Basic identifier. The type can therefore be renamed locally without changing the message,
''' but altering either string stops values from matching the service's contract.
''' GeneratedCodeAttribute only marks the type as tool-produced and has no effect at run time.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Login.LoginStateEnumeration", [Namespace]:="http://schemas.datacontract.org/2004/07/LoginModels")>  _
Public Enum LoginLoginStateEnumeration As Integer
    
    ''' <summary>
    ''' With DataContractAttribute on an enum, only members that carry EnumMemberAttribute are
    ''' serialized, and they travel by name rather than by number. Unknown is 0, so it is also the
    ''' value of any field or variable of this enum that was never assigned.
    ''' </summary>
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Unknown = 0
    
    ''' <summary>
    ''' Requested, like the other members, is written into the XML as its name. A reply containing a
    ''' name that this enum lacks makes deserialization throw rather than yielding a bare number.
    ''' </summary>
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Requested = 1
    
    ''' <summary>
    ''' The value 2 matters only inside this process, for example when code converts with CType
    ''' under Option Strict; on the wire Confirmed is sent as its name.
    ''' </summary>
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Confirmed = 2
    
    ''' <summary>
    ''' A member added here means nothing to the service unless its contract has the same name.
    ''' Removing Denied would make any reply that carries it fail to deserialize.
    ''' </summary>
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Denied = 3
End Enum

''' <summary>
''' ConfigurationName is the contract name that a client endpoint in configuration must give to be
''' bound to this interface. No Namespace is set, which leaves the contract in the default
''' tempuri.org namespace that the Action strings below also use.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="DorravoProServiceReference.IDorravoCloudService")>  _
Public Interface IDorravoCloudService
    
    ''' <summary>
    ''' Operations are dispatched by the Action header, not by the interface or method name. The
    ''' ILoginCloudService, ILicenseCloudService, ISubscriptionCloudService and
    ''' IPollCloudService segments in these Action strings must stay exactly as written, even
    ''' though they differ from IDorravoCloudService.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILoginCloudService/AuthenticateLogin", ReplyAction:="http://tempuri.org/ILoginCloudService/AuthenticateLoginResponse")>  _
    Function AuthenticateLogin(ByVal TargetEmailAddress As String) As LoginLoginStateEnumeration
    
    ''' <summary>
    ''' The reply is deserialized into a new Login, separate from the argument. Anything the service
    ''' changes or fills in is visible only through the return value, not through the object that
    ''' was passed in.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILoginCloudService/CreateLogin", ReplyAction:="http://tempuri.org/ILoginCloudService/CreateLoginResponse")>  _
    Function CreateLogin(ByVal TargetLogin As Login) As Login
    
    ''' <summary>
    ''' No operation in this contract sets IsOneWay, so each one is request-reply. The call blocks
    ''' until the ReplyAction message arrives, and a SOAP fault from the service surfaces as an
    ''' exception rather than as a False result.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILoginCloudService/SendConfirmationEmail", ReplyAction:="http://tempuri.org/ILoginCloudService/SendConfirmationEmailResponse")>  _
    Function SendConfirmationEmail(ByVal TargetLoginKey As String) As Boolean
    
    ''' <summary>
    ''' ConfirmLogin and both GetLoginFor operations return a Login. The service decides whether an
    ''' unmatched token or key produces Nothing or a SOAP fault, so callers should handle both
    ''' outcomes.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILoginCloudService/ConfirmLogin", ReplyAction:="http://tempuri.org/ILoginCloudService/ConfirmLoginResponse")>  _
    Function ConfirmLogin(ByVal TargetConfirmationToken As String) As Login
    
    ''' <summary>
    ''' SetState both takes and returns a LoginLoginStateEnumeration. The returned value is the one
    ''' deserialized from the reply, so it can differ from TargetState and is the one to rely on
    ''' afterwards.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILoginCloudService/SetState", ReplyAction:="http://tempuri.org/ILoginCloudService/SetStateResponse")>  _
    Function SetState(ByVal TargetLoginKey As String, ByVal TargetState As LoginLoginStateEnumeration) As LoginLoginStateEnumeration
    
    ''' <summary>
    ''' BindingList is only the client-side collection type. DataContractSerializer treats list
    ''' collections of the same item type as equivalent on the wire, so whatever collection the
    ''' service sends is built here as a BindingList, which raises ListChanged for data binding.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILoginCloudService/GetLoginKeys", ReplyAction:="http://tempuri.org/ILoginCloudService/GetLoginKeysResponse")>  _
    Function GetLoginKeys() As System.ComponentModel.BindingList(Of String)
    
    ''' <summary>
    ''' In the request body, parameter names become element names. TargetEmailAddress, here and in
    ''' AuthenticateLogin, must keep its spelling for the service to bind the value.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILoginCloudService/GetLoginForGivenEmailAddress", ReplyAction:="http://tempuri.org/ILoginCloudService/GetLoginForGivenEmailAddressResponse")>  _
    Function GetLoginForGivenEmailAddress(ByVal TargetEmailAddress As String) As Login
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILoginCloudService/GetLoginForGivenKey", ReplyAction:="http://tempuri.org/ILoginCloudService/GetLoginForGivenKeyResponse")>  _
    Function GetLoginForGivenKey(ByVal TargetLoginKey As String) As Login
    
    ''' <summary>
    ''' LicenseLoopback is the only operation in the ILicenseCloudService group. It sends one String
    ''' and returns one String, which makes it the smallest round trip through the channel.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILicenseCloudService/LicenseLoopback", ReplyAction:="http://tempuri.org/ILicenseCloudService/LicenseLoopbackResponse")>  _
    Function LicenseLoopback(ByVal TargetValue As String) As String
    
    ''' <summary>
    ''' The Action and ReplyAction strings are split with &amp; and _ only to fit the line. The
    ''' pieces are joined at compile time into one constant, here ending in PrimaryEmail, and the
    ''' joined text must match the service exactly, so an edit must not add or drop characters at
    ''' the break.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/GetSubscriptionHeadersForGivenSubscriptionPri"& _ 
        "maryEmail", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/GetSubscriptionHeadersForGivenSubscriptionPri"& _ 
        "maryEmailResponse")>  _
    Function GetSubscriptionHeadersForGivenSubscriptionPrimaryEmail(ByVal TargetSubscriptionPrimaryEmail As String) As System.ComponentModel.BindingList(Of SubscriptionHeader)
    
    ''' <summary>
    ''' An empty BindingList and Nothing are different results. A reply with an empty collection
    ''' gives an empty list, while a nil element gives Nothing, so code that iterates the result
    ''' should check for both.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/GetSubscriptionHeadersForGivenTag", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/GetSubscriptionHeadersForGivenTagResponse")>  _
    Function GetSubscriptionHeadersForGivenTag(ByVal TargetSubscriptionTag As String) As System.ComponentModel.BindingList(Of SubscriptionHeader)
    
    ''' <summary>
    ''' A Date travels as xs:dateTime and carries its DateTimeKind. Local, Utc and Unspecified
    ''' values with the same clock reading can therefore mean different instants to the service, so
    ''' keep the Kind consistent across calls.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/GetSubscriptionHeadersExpiringOnOrAfterDate", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/GetSubscriptionHeadersExpiringOnOrAfterDateResponse")>  _
    Function GetSubscriptionHeadersExpiringOnOrAfterDate(ByVal TargetSubscriptionExpirationDate As Date) As System.ComponentModel.BindingList(Of SubscriptionHeader)
    
    ''' <summary>
    ''' Here the break falls inside the final word. "...AccessKeyR" joined with "esponse" gives a
    ''' ReplyAction ending in AccessKeyResponse.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/GetSubscriptionHeadersForGivenAccessKey", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/GetSubscriptionHeadersForGivenAccessKeyR"& _ 
        "esponse")>  _
    Function GetSubscriptionHeadersForGivenAccessKey(ByVal TargetAccessKey As String) As System.ComponentModel.BindingList(Of SubscriptionHeader)
    
    ''' <summary>
    ''' As with CreateLogin, the Subscription argument is serialized and sent. The returned
    ''' Subscription is a separate instance built from the reply.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/CreateSubscription", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/CreateSubscriptionResponse")>  _
    Function CreateSubscription(ByVal TargetSubscription As Subscription) As Subscription
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SendSubscriptionConfirmationEmail", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SendSubscriptionConfirmationEmailResponse")>  _
    Function SendSubscriptionConfirmationEmail(ByVal TargetSubscriptionKey As String) As Boolean
    
    ''' <summary>
    ''' ConfirmSubscription has the same shape as ConfirmLogin: a token string goes in and the whole
    ''' object comes back.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/ConfirmSubscription", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/ConfirmSubscriptionResponse")>  _
    Function ConfirmSubscription(ByVal TargetConfirmationToken As String) As Subscription
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SendSubscriptionLoginEmail", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SendSubscriptionLoginEmailResponse")>  _
    Function SendSubscriptionLoginEmail(ByVal TargetSubscriptionKey As String) As Boolean
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SendSubscriptionJoinEmail", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SendSubscriptionJoinEmailResponse")>  _
    Function SendSubscriptionJoinEmail(ByVal TargetSubscriptionKey As String) As Boolean
    
    ''' <summary>
    ''' This and the next two e-mail operations are the only subscription operations that take a
    ''' Credential. As in every IPollCloudService operation, it is the first argument, of the type
    ''' returned by the authenticate and join operations further down.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SendSessionSummaryEmail", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SendSessionSummaryEmailResponse")>  _
    Function SendSessionSummaryEmail(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Boolean
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SendSubscriptionExpirationAlertEmail", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SendSubscriptionExpirationAlertEmailResponse")>  _
    Function SendSubscriptionExpirationAlertEmail(ByVal TargetCredential As Credential, ByVal TargetSubscriptionKey As String) As Boolean
    
    ''' <summary>
    ''' The break splits Email, so the joined Action ends in AttemptAlertEmail and the ReplyAction
    ''' ends in AttemptAlertEmailResponse.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SendExpiredSubscriptionLoginAttemptAlertE"& _ 
        "mail", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SendExpiredSubscriptionLoginAttemptAlertE"& _ 
        "mailResponse")>  _
    Function SendExpiredSubscriptionLoginAttemptAlertEmail(ByVal TargetCredential As Credential, ByVal TargetSubscriptionKey As String) As Boolean
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/GetSubscription", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/GetSubscriptionResponse")>  _
    Function GetSubscription(ByVal TargetSubscriptionKey As String) As Subscription
    
    ''' <summary>
    ''' SetIsVerified and the Set, Add and Remove operations after it are Subs, but they still wait
    ''' for an empty reply at their ReplyAction. A caller therefore learns of a SOAP fault before it
    ''' continues.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SetIsVerified", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SetIsVerifiedResponse")>  _
    Sub SetIsVerified(ByVal TargetSubscriptionKey As String, ByVal TargetIsVerified As Boolean)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SetAccessKey", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SetAccessKeyResponse")>  _
    Sub SetAccessKey(ByVal TargetSubscriptionKey As String, ByVal TargetAccessKey As String)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SetPrimaryEmail", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SetPrimaryEmailResponse")>  _
    Sub SetPrimaryEmail(ByVal TargetSubscriptionKey As String, ByVal TargetPrimaryEmail As String)
    
    ''' <summary>
    ''' The password is sent as an ordinary string element of the message. Whether it is protected
    ''' in transit depends on the binding configured for the endpoint, not on this contract.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SetPrimaryEmailPassword", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SetPrimaryEmailPasswordResponse")>  _
    Sub SetPrimaryEmailPassword(ByVal TargetSubscriptionKey As String, ByVal TargetPrimaryEmailPassword As String)
    
    ''' <summary>
    ''' The same Date rule as in GetSubscriptionHeadersExpiringOnOrAfterDate applies: the value's
    ''' Kind is serialized with it.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SetExpirationDate", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SetExpirationDateResponse")>  _
    Sub SetExpirationDate(ByVal TargetSubscriptionKey As String, ByVal TargetExpirationDate As Date)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SetTag", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SetTagResponse")>  _
    Sub SetTag(ByVal TargetSubscriptionKey As String, ByVal TargetTag As String)
    
    ''' <summary>
    ''' WebAppIDEnumeration is nested in WebAppIdentifier in SubscriptionModels. AddWebApp,
    ''' RemoveWebApp and the three join operations all use it, so a change to that enum affects each
    ''' of them.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/AddWebApp", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/AddWebAppResponse")>  _
    Sub AddWebApp(ByVal TargetSubscriptionKey As String, ByVal TargetWebAppId As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/RemoveWebApp", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/RemoveWebAppResponse")>  _
    Sub RemoveWebApp(ByVal TargetSubscriptionKey As String, ByVal TargetWebAppId As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration)
    
    ''' <summary>
    ''' The client does not check this Integer before sending it. A zero or negative value reaches
    ''' the service unchanged.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SetMaxSessionAdmins", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SetMaxSessionAdminsResponse")>  _
    Sub SetMaxSessionAdmins(ByVal TargetSubscriptionKey As String, ByVal TargetMaxSessionAdmins As Integer)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/AddSessionAdmin", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/AddSessionAdminResponse")>  _
    Sub AddSessionAdmin(ByVal TargetSubscriptionKey As String, ByVal TargetSessionAdmin As SessionAdmin)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/RemoveSessionAdmin", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/RemoveSessionAdminResponse")>  _
    Sub RemoveSessionAdmin(ByVal TargetSubscriptionKey As String, ByVal TargetSessionAdmin As SessionAdmin)
    
    ''' <summary>
    ''' The Integer's request element is named TargetMaxSessionAdmins, the same as in
    ''' SetMaxSessionAdmins, because parameter names become element names. Renaming it in either
    ''' method changes what the service receives.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SetMaxWebParticipants", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SetMaxWebParticipantsResponse")>  _
    Sub SetMaxWebParticipants(ByVal TargetSubscriptionKey As String, ByVal TargetMaxSessionAdmins As Integer)
    
    ''' <summary>
    ''' An ad hoc option is sent as a name and a value, both strings. Any typed value must be turned
    ''' into text by the caller, and the service sees only that text.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/SetAdHocOption", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/SetAdHocOptionResponse")>  _
    Sub SetAdHocOption(ByVal TargetSubscriptionKey As String, ByVal TargetAdHocOptionName As String, ByVal TargetAdHocOptionValue As String)
    
    ''' <summary>
    ''' The split ReplyAction joins to AuthenticateSessionAdminUsingAccessKeyResponse. Like
    ''' AuthenticateSessionAdmin, this operation returns a Credential.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/AuthenticateSessionAdminUsingAccessKey", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/AuthenticateSessionAdminUsingAccessKeyRe"& _ 
        "sponse")>  _
    Function AuthenticateSessionAdminUsingAccessKey(ByVal TargetAccessKey As String, ByVal TargetPassword As String) As Credential
    
    ''' <summary>
    ''' The e-mail variant differs from the access-key variant only in its first argument. Both
    ''' return the Credential type that the polling operations require.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/AuthenticateSessionAdmin", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/AuthenticateSessionAdminResponse")>  _
    Function AuthenticateSessionAdmin(ByVal TargetEmailAddress As String, ByVal TargetPassword As String) As Credential
    
    ''' <summary>
    ''' This joins by access key instead of subscription key, and its split strings join to
    ''' UsingAccessKey and UsingAccessKeyResponse. The Participant is serialized with the call, so
    ''' its details must be set before calling.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/JoinParticipantToPollingSessionUsingAccessK"& _ 
        "ey", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/JoinParticipantToPollingSessionUsingAccessK"& _ 
        "eyResponse")>  _
    Function JoinParticipantToPollingSessionUsingAccessKey(ByVal TargetAccessKey As String, ByVal TargetWebAppID As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration, ByVal TargetSessionKey As String, ByVal TargetParticipant As Participant) As Credential
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/JoinParticipantToPollingSession", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/JoinParticipantToPollingSessionResponse")>  _
    Function JoinParticipantToPollingSession(ByVal TargetSubscriptionKey As String, ByVal TargetWebAppID As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration, ByVal TargetSessionKey As String, ByVal TargetParticipant As Participant) As Credential
    
    ''' <summary>
    ''' The group variant takes no Participant, which is the only difference in its parameters from
    ''' JoinParticipantToPollingSession. It too returns a Credential.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ISubscriptionCloudService/JoinParticipantGroupToPollingSession", ReplyAction:="http://tempuri.org/ISubscriptionCloudService/JoinParticipantGroupToPollingSessionResponse")>  _
    Function JoinParticipantGroupToPollingSession(ByVal TargetSubscriptionKey As String, ByVal TargetWebAppID As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration, ByVal TargetSessionKey As String) As Credential
    
    ''' <summary>
    ''' The session type travels by enum member name, so it must be a member that the service's enum
    ''' also defines. The result uses the same BindingList collection rules as the other list
    ''' operations.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetSessionHeaders", ReplyAction:="http://tempuri.org/IPollCloudService/GetSessionHeadersResponse")>  _
    Function GetSessionHeaders(ByVal TargetCredential As Credential, ByVal TargetSessionType As PollModels.Session.SessionTypeEnumeration) As System.ComponentModel.BindingList(Of SessionHeader)
    
    ''' <summary>
    ''' Master, template and polling sessions each have a Get and Put pair keyed by a session key.
    ''' Each Put returns the Session as deserialized from the reply, and that is the copy to keep.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetMasterSession", ReplyAction:="http://tempuri.org/IPollCloudService/GetMasterSessionResponse")>  _
    Function GetMasterSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Session
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/PutMasterSession", ReplyAction:="http://tempuri.org/IPollCloudService/PutMasterSessionResponse")>  _
    Function PutMasterSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSession As Session) As Session
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetTemplateSession", ReplyAction:="http://tempuri.org/IPollCloudService/GetTemplateSessionResponse")>  _
    Function GetTemplateSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Session
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/PutTemplateSession", ReplyAction:="http://tempuri.org/IPollCloudService/PutTemplateSessionResponse")>  _
    Function PutTemplateSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSession As Session) As Session
    
    ''' <summary>
    ''' MoveTemplateSession keeps one session key across two subscription keys, while
    ''' CopyTemplateSession takes separate source and destination session keys. In both, source
    ''' arguments come before destination ones.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/MoveTemplateSession", ReplyAction:="http://tempuri.org/IPollCloudService/MoveTemplateSessionResponse")>  _
    Sub MoveTemplateSession(ByVal TargetCredential As Credential, ByVal SourceSubscriptionKey As String, ByVal DestinationSubscriptionKey As String, ByVal TargetSessionKey As String)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/CopyTemplateSession", ReplyAction:="http://tempuri.org/IPollCloudService/CopyTemplateSessionResponse")>  _
    Sub CopyTemplateSession(ByVal TargetCredential As Credential, ByVal SourceSubscriptionKey As String, ByVal DestinationSubscriptionKey As String, ByVal SourceSessionKey As String, ByVal DestinationSessionKey As String)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetPollingSession", ReplyAction:="http://tempuri.org/IPollCloudService/GetPollingSessionResponse")>  _
    Function GetPollingSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Session
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/PutPollingSession", ReplyAction:="http://tempuri.org/IPollCloudService/PutPollingSessionResponse")>  _
    Function PutPollingSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSession As Session) As Session
    
    ''' <summary>
    ''' CreatePollingSession starts from a template session key, while CreateAdHocPollingSession
    ''' needs only the Credential. Both return a Session from the reply.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/CreatePollingSession", ReplyAction:="http://tempuri.org/IPollCloudService/CreatePollingSessionResponse")>  _
    Function CreatePollingSession(ByVal TargetCredential As Credential, ByVal TargetTemplateSessionKey As String) As Session
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/CreateAdHocPollingSession", ReplyAction:="http://tempuri.org/IPollCloudService/CreateAdHocPollingSessionResponse")>  _
    Function CreateAdHocPollingSession(ByVal TargetCredential As Credential) As Session
    
    ''' <summary>
    ''' ActivatePollingSession takes a session key, but DeactivatePollingSession takes only the
    ''' Credential, so the caller does not name which session deactivation applies to.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/ActivatePollingSession", ReplyAction:="http://tempuri.org/IPollCloudService/ActivatePollingSessionResponse")>  _
    Sub ActivatePollingSession(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/DeactivatePollingSession", ReplyAction:="http://tempuri.org/IPollCloudService/DeactivatePollingSessionResponse")>  _
    Sub DeactivatePollingSession(ByVal TargetCredential As Credential)
    
    ''' <summary>
    ''' All metadata pairs travel in one message as a single collection. An empty BindingList sends
    ''' an empty collection, which on the wire is different from passing Nothing.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/SaveMetadataToPollingSession", ReplyAction:="http://tempuri.org/IPollCloudService/SaveMetadataToPollingSessionResponse")>  _
    Sub SaveMetadataToPollingSession(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal TargetMetadataKeyValuePairs As System.ComponentModel.BindingList(Of MetadataKeyValuePair))
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/RegisterParticipantToActivePollingSession", ReplyAction:="http://tempuri.org/IPollCloudService/RegisterParticipantToActivePollingSessionResponse")>  _
    Sub RegisterParticipantToActivePollingSession(ByVal TargetCredential As Credential, ByVal TargetParticipant As Participant)
    
    ''' <summary>
    ''' Slide and poll ordinals are plain Integers, and this contract does not fix whether counting
    ''' starts at zero or one. Keep to whatever convention the callers of ShowSlide, OpenPolling and
    ''' RecordResponsesForPollOrdinal already share.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/ShowSlide", ReplyAction:="http://tempuri.org/IPollCloudService/ShowSlideResponse")>  _
    Sub ShowSlide(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSlideOrdinal As Integer, ByVal TargetSlideShowState As PollModels.Session.SlideShowStateEnumeration)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/OpenPolling", ReplyAction:="http://tempuri.org/IPollCloudService/OpenPollingResponse")>  _
    Sub OpenPolling(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal TargetPollingSlideOrdinal As Integer)
    
    ''' <summary>
    ''' This is the same exchange as OpenAdHocPolling without the AnswerCount argument. Both return
    ''' an Integer read from the reply.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/OpenAdHocPollingWithDefaultAnswerCount", ReplyAction:="http://tempuri.org/IPollCloudService/OpenAdHocPollingWithDefaultAnswerCountResponse")>  _
    Function OpenAdHocPollingWithDefaultAnswerCount(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String) As Integer
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/OpenAdHocPolling", ReplyAction:="http://tempuri.org/IPollCloudService/OpenAdHocPollingResponse")>  _
    Function OpenAdHocPolling(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal AnswerCount As Integer) As Integer
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/ClosePolling", ReplyAction:="http://tempuri.org/IPollCloudService/ClosePollingResponse")>  _
    Sub ClosePolling(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/ResetPollingToIdle", ReplyAction:="http://tempuri.org/IPollCloudService/ResetPollingToIdleResponse")>  _
    Sub ResetPollingToIdle(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String)
    
    ''' <summary>
    ''' AudienceView and PresenterView are serialized whole into the request. Each call sends the
    ''' full object, not only the fields that changed.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/SetAudienceView", ReplyAction:="http://tempuri.org/IPollCloudService/SetAudienceViewResponse")>  _
    Sub SetAudienceView(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetAudienceView As AudienceView)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/SetPresenterView", ReplyAction:="http://tempuri.org/IPollCloudService/SetPresenterViewResponse")>  _
    Sub SetPresenterView(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetPresenterView As PresenterView)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetPollingSessionHeader", ReplyAction:="http://tempuri.org/IPollCloudService/GetPollingSessionHeaderResponse")>  _
    Function GetPollingSessionHeader(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As SessionHeader
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/SetIsRemoteControlEnabled", ReplyAction:="http://tempuri.org/IPollCloudService/SetIsRemoteControlEnabledResponse")>  _
    Sub SetIsRemoteControlEnabled(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetIsRemoteControlEnabled As Boolean)
    
    ''' <summary>
    ''' A whole batch of Response objects goes in one message, and RecordResponsesForPollOrdinal
    ''' adds an explicit poll ordinal. A very large list is limited by the binding's maximum message
    ''' size.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/RecordResponses", ReplyAction:="http://tempuri.org/IPollCloudService/RecordResponsesResponse")>  _
    Sub RecordResponses(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal TargetResponses As System.ComponentModel.BindingList(Of Response))
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/RecordResponsesForPollOrdinal", ReplyAction:="http://tempuri.org/IPollCloudService/RecordResponsesForPollOrdinalResponse")>  _
    Sub RecordResponsesForPollOrdinal(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal TargetPollOrdinal As Integer, ByVal TargetResponses As System.ComponentModel.BindingList(Of Response))
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/RecordTextMessages", ReplyAction:="http://tempuri.org/IPollCloudService/RecordTextMessagesResponse")>  _
    Sub RecordTextMessages(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal TargetTextMessages As System.ComponentModel.BindingList(Of TextMessage))
    
    ''' <summary>
    ''' The three trailing arguments are sent as given. RecordedSinceDateTime carries its
    ''' DateTimeKind, and MaxCount is not checked here, so zero or negative values reach the service
    ''' unchanged.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetTextMessages", ReplyAction:="http://tempuri.org/IPollCloudService/GetTextMessagesResponse")>  _
    Function GetTextMessages(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal RecordedSinceDateTime As Date, ByVal MaxCount As Integer, ByVal GetOnlyThoseAvailableForDisplay As Boolean) As System.ComponentModel.BindingList(Of TextMessage)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetTextMessage", ReplyAction:="http://tempuri.org/IPollCloudService/GetTextMessageResponse")>  _
    Function GetTextMessage(ByVal TargetCredential As Credential, ByVal TargetTextMessageKey As String) As TextMessage
    
    ''' <summary>
    ''' PutTextMessage sends both a key and the object and returns a TextMessage from the reply.
    ''' That returned copy, not the argument, reflects what the service holds.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/PutTextMessage", ReplyAction:="http://tempuri.org/IPollCloudService/PutTextMessageResponse")>  _
    Function PutTextMessage(ByVal TargetCredential As Credential, ByVal TargetTextMessageKey As String, ByVal TargetTextMessage As TextMessage) As TextMessage
    
    ''' <summary>
    ''' This Create operation and CreateParticipantResponseSummaryReport return a String, while the
    ''' other five Create report operations are Subs that return nothing. All of them are
    ''' request-reply.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/CreateResponsesPerAnswerReport", ReplyAction:="http://tempuri.org/IPollCloudService/CreateResponsesPerAnswerReportResponse")>  _
    Function CreateResponsesPerAnswerReport(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As String
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/CreateParticipantResponseSummaryReport", ReplyAction:="http://tempuri.org/IPollCloudService/CreateParticipantResponseSummaryReportResponse")>  _
    Function CreateParticipantResponseSummaryReport(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As String
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/CreateWeightedCorrectPerSlideBySlideGroupReport", ReplyAction:="http://tempuri.org/IPollCloudService/CreateWeightedCorrectPerSlideBySlideGroupReportResponse")>  _
    Sub CreateWeightedCorrectPerSlideBySlideGroupReport(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String)
    
    ''' <summary>
    ''' The comparison and merge reports are created from a definition object rather than from a
    ''' session key. The whole definition is serialized into the request.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/CreateSessionComparisonReport", ReplyAction:="http://tempuri.org/IPollCloudService/CreateSessionComparisonReportResponse")>  _
    Sub CreateSessionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetSessionComparisonReportDefinition As SessionComparisonReportDefinition)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/CreateQuestionComparisonReport", ReplyAction:="http://tempuri.org/IPollCloudService/CreateQuestionComparisonReportResponse")>  _
    Sub CreateQuestionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetQuestionComparisonReportDefinition As QuestionComparisonReportDefinition)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/CreateMasterQuestionComparisonReport", ReplyAction:="http://tempuri.org/IPollCloudService/CreateMasterQuestionComparisonReportResponse")>  _
    Sub CreateMasterQuestionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetMasterQuestionComparisonReportDefinition As MasterQuestionComparisonReportDefinition)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/CreateMasterQuestionMergeReport", ReplyAction:="http://tempuri.org/IPollCloudService/CreateMasterQuestionMergeReportResponse")>  _
    Sub CreateMasterQuestionMergeReport(ByVal TargetCredential As Credential, ByVal TargetMasterQuestionMergeReportDefinition As MasterQuestionMergeReportDefinition)
    
    ''' <summary>
    ''' GetReportHeaders is keyed by session key, but the Get report operations below take a report
    ''' key. Reading a report therefore needs a key separate from the session key.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetReportHeaders", ReplyAction:="http://tempuri.org/IPollCloudService/GetReportHeadersResponse")>  _
    Function GetReportHeaders(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As System.ComponentModel.BindingList(Of ReportHeader)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetParticipantResponseSummaryReport", ReplyAction:="http://tempuri.org/IPollCloudService/GetParticipantResponseSummaryReportResponse")>  _
    Function GetParticipantResponseSummaryReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As ParticipantResponseSummaryReport
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetResponsesPerAnswerReport", ReplyAction:="http://tempuri.org/IPollCloudService/GetResponsesPerAnswerReportResponse")>  _
    Function GetResponsesPerAnswerReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As ResponsesPerAnswerReport
    
    ''' <summary>
    ''' The ReplyAction is split as "Respons" and "e", so the joined constant ends in
    ''' GetWeightedCorrectPerSlideBySlideGroupReportResponse.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetWeightedCorrectPerSlideBySlideGroupReport", ReplyAction:="http://tempuri.org/IPollCloudService/GetWeightedCorrectPerSlideBySlideGroupReportRespons"& _ 
        "e")>  _
    Function GetWeightedCorrectPerSlideBySlideGroupReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As WeightedCorrectPerSlideBySlideGroupReport
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetSessionComparisonReport", ReplyAction:="http://tempuri.org/IPollCloudService/GetSessionComparisonReportResponse")>  _
    Function GetSessionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As SessionComparisonReport
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetQuestionComparisonReport", ReplyAction:="http://tempuri.org/IPollCloudService/GetQuestionComparisonReportResponse")>  _
    Function GetQuestionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As QuestionComparisonReport
    
    ''' <summary>
    ''' Each Get report operation returns its own report type. A reply whose body does not match the
    ''' declared return type's data contract fails to deserialize instead of returning a partial
    ''' object.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPollCloudService/GetMasterQuestionMergeReport", ReplyAction:="http://tempuri.org/IPollCloudService/GetMasterQuestionMergeReportResponse")>  _
    Function GetMasterQuestionMergeReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As MasterQuestionMergeReport
End Interface
