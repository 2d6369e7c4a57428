Option Strict On
Option Explicit On

Imports System.Runtime.Serialization

Namespace AppCenterServiceReference
    
    ''' <summary>
    ''' Wire contract for one usage event. Name and Namespace must stay equal to the ones the
    ''' service uses, or the service will not recognise the body. The class also supports binary
    ''' serialization and change notification for bound views.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="EventLogEntry", [Namespace]:="http://schemas.datacontract.org/2004/07/AppCenterServiceWebRole"),  _
     System.SerializableAttribute()>  _
    Public Class EventLogEntry
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds members the service sent that this class does not declare, so they survive a
        ''' receive-then-send round trip. It is marked NonSerialized, so binary serialization drops
        ''' it.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets binary deserialization accept data written before this field existed.
        ''' It does not affect the data contract, where every DataMember here is already optional by
        ''' default.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AppIDField As Global.AppCenterServiceProxy.AppCenterServiceReference.AppIdentifier.AppIDEnumeration
        
        ''' <summary>
        ''' When never set, this is 0 and is sent as AppInstall.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventActionField As Global.AppCenterServiceProxy.AppCenterServiceReference.EventLogEntry.EventActionEnumeration
        
        ''' <summary>
        ''' Nothing until set. Because the DataMember below keeps EmitDefaultValue at its default of
        ''' True, a Nothing payload is still written, as an element marked nil, rather than being
        ''' left out of the body.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventPayloadField As String
        
        ''' <summary>
        ''' When never set, this is 0 and is sent as App.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventTypeField As Global.AppCenterServiceProxy.AppCenterServiceReference.EventLogEntry.EventTypeEnumeration
        
        ''' <summary>
        ''' The value is stored exactly as given, with no validation or trimming, so any check on
        ''' its format happens in the caller or the service.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LicenseKeyField As String
        
        ''' <summary>
        ''' Like LicenseKey, its setter compares by reference, and a Nothing value is written as a
        ''' nil element.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LoginKeyField As String
        
        ''' <summary>
        ''' When never set, this is sent as Date.MinValue.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RecordedDateTimeField As Date
        
        ''' <summary>
        ''' RaiseEvent in Visual Basic does nothing when no handler is attached, so instances used
        ''' only for transport never build event arguments.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Hidden from property grids. The data contract serializer fills it on receive and writes
        ''' it back on send.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                ' Nothing for an instance built in code. Only an instance produced by
                ' deserializing a reply, or one whose value was assigned, carries unknown members.
                Return Me.extensionDataField
            End Get
            Set
                ' Assigning Nothing discards any unknown members, so the next send of this object
                ' omits them. Unlike the data properties, this setter raises no PropertyChanged.
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With no Name given, the element takes the property's name, so renaming AppID changes the
        ''' wire name. With no Order given, members are written alphabetically: AppID, EventAction,
        ''' EventPayload, EventType, LicenseKey, LoginKey, RecordedDateTime.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AppID() As Global.AppCenterServiceProxy.AppCenterServiceReference.AppIdentifier.AppIDEnumeration
            Get
                ' Returns the enum's zero value until set, because the field is never initialised
                ' in this class.
                Return Me.AppIDField
            End Get
            Set
                ' Value types compare with Equals, so the event fires only on a real change. A
                ' binding that writes back the same value does not trigger another round of
                ' notifications.
                If (Me.AppIDField.Equals(value) <> true) Then
                    ' The field is written before the event is raised, so a handler that reads
                    ' AppID already sees the new value.
                    Me.AppIDField = value
                    ' The name is a literal string. If the property is renamed and this string is
                    ' not, bindings listening for the new name never refresh.
                    Me.RaisePropertyChanged("AppID")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The same naming and ordering rules as AppID apply, so this element is named EventAction
        ''' and is written second.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventAction() As Global.AppCenterServiceProxy.AppCenterServiceReference.EventLogEntry.EventActionEnumeration
            Get
                Return Me.EventActionField
            End Get
            Set
                ' Example: setting AppUploadLog twice in a row raises PropertyChanged once,
                ' because the second Equals comparison finds no change.
                If (Me.EventActionField.Equals(value) <> true) Then
                    Me.EventActionField = value
                    Me.RaisePropertyChanged("EventAction")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Nothing is sent as nil, not as an empty string, so the two stay distinct on the wire and
        ''' after deserialization.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventPayload() As String
            Get
                Return Me.EventPayloadField
            End Get
            Set
                ' Strings compare by reference, so an equal string held in a different instance
                ' still counts as a change and raises PropertyChanged. Nothing replaced by Nothing
                ' does not.
                If (Object.ReferenceEquals(Me.EventPayloadField, value) <> true) Then
                    ' Only the reference is kept. Strings are immutable, so the caller cannot
                    ' alter the stored text afterwards.
                    Me.EventPayloadField = value
                    Me.RaisePropertyChanged("EventPayload")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The element is named EventType and follows EventPayload in the alphabetical member
        ''' order.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventType() As Global.AppCenterServiceProxy.AppCenterServiceReference.EventLogEntry.EventTypeEnumeration
            Get
                Return Me.EventTypeField
            End Get
            Set
                ' No check links EventType to EventAction. Any pairing, such as License with
                ' AppInstall, is accepted and sent as set.
                If (Me.EventTypeField.Equals(value) <> true) Then
                    Me.EventTypeField = value
                    Me.RaisePropertyChanged("EventType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LicenseKey() As String
            Get
                Return Me.LicenseKeyField
            End Get
            Set
                ' Example: two separately built strings with the same text are different
                ' references, so assigning the second raises PropertyChanged even though a bound
                ' view shows no visible change.
                If (Object.ReferenceEquals(Me.LicenseKeyField, value) <> true) Then
                    Me.LicenseKeyField = value
                    Me.RaisePropertyChanged("LicenseKey")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LoginKey() As String
            Get
                Return Me.LoginKeyField
            End Get
            Set
                ' The same reference comparison as LicenseKey applies, so assigning Nothing over
                ' Nothing raises nothing.
                If (Object.ReferenceEquals(Me.LoginKeyField, value) <> true) Then
                    Me.LoginKeyField = value
                    Me.RaisePropertyChanged("LoginKey")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The data contract serializer writes the Kind along with the value. A Utc value ends in
        ''' Z, a Local value carries the machine's offset, and an Unspecified value carries neither,
        ''' so the receiver may read the same ticks as a different instant.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RecordedDateTime() As Date
            Get
                ' Date is a value type, so the caller receives its own copy.
                Return Me.RecordedDateTimeField
            End Get
            Set
                ' Date.Equals compares ticks only, so a value that differs just in Kind is treated
                ' as unchanged. It is neither stored nor announced.
                If (Me.RecordedDateTimeField.Equals(value) <> true) Then
                    ' Because Kind is ignored above, assigning the same ticks as Utc over a stored
                    ' Local value keeps Local, and the serialized text keeps the local offset.
                    Me.RecordedDateTimeField = value
                    Me.RaisePropertyChanged("RecordedDateTime")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised synchronously on the thread that ran the setter. A UI bound to this object needs
        ''' the setter to run on the UI thread.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' A new args object is built for each call. If a handler throws, the exception leaves
            ' the setter after the field has already changed, and any handlers after it are not
            ' called.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
        
        ''' <summary>
        ''' Enum values travel by member name, not by number. Renaming a member breaks the exchange,
        ''' and a name the service sends that is missing here makes deserialization of the whole
        ''' reply fail. The dotted contract Name must also match the service.
        ''' </summary>
        <System.Runtime.Serialization.DataContractAttribute(Name:="EventLogEntry.EventActionEnumeration", [Namespace]:="http://schemas.datacontract.org/2004/07/AppCenterServiceWebRole"),  _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Enum EventActionEnumeration As Integer
            
            ''' <summary>
            ''' EnumMember without a Value sends the member name itself, here AppInstall. The number
            ''' 0 matters only in memory and in binary serialization.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            AppInstall = 0
            
            ''' <summary>
            ''' Example: an entry whose EventAction is AppUploadLog is written as the text
            ''' AppUploadLog, not as 1.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            AppUploadLog = 1
            
            ''' <summary>
            ''' Casting a number that has no member, such as CType(9, EventActionEnumeration),
            ''' compiles and can be assigned. Serializing the entry then fails, because 9 has no
            ''' name to send.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            LicenseActivate = 2
            
            ''' <summary>
            ''' Written as LoginTBD on the wire, so the name must match the service's member letter
            ''' for letter.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            LoginTBD = 3
        End Enum
        
        ''' <summary>
        ''' The same name rules apply as for EventActionEnumeration.
        ''' </summary>
        <System.Runtime.Serialization.DataContractAttribute(Name:="EventLogEntry.EventTypeEnumeration", [Namespace]:="http://schemas.datacontract.org/2004/07/AppCenterServiceWebRole"),  _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Enum EventTypeEnumeration As Integer
            
            ''' <summary>
            ''' The enum is not marked Flags, so members are not meant to be combined. App Or
            ''' License yields 1, which is simply License.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            App = 0
            
            ''' <summary>
            ''' Only the name is sent, so renumbering members here changes binary-serialized data
            ''' but not data contract messages.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            License = 1
            
            ''' <summary>
            ''' License Or Login yields 3, which has no member here, so an entry holding it cannot
            ''' be serialized.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            Login = 2
        End Enum
    End Class

''' <summary>
''' ConfigurationName ties this contract to the contract attribute of client endpoint entries in the
''' application configuration. Renaming it breaks endpoint lookup.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="AppCenterServiceReference.IAppCenterService")>  _
Public Interface IAppCenterService
    
    ''' <summary>
    ''' Every Action and ReplyAction must match the service's exactly, because the service
    ''' dispatches on Action and a changed string ends in a fault instead of a call. Each operation
    ''' is request-reply and blocks until the reply arrives or the timeout expires.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/LoopbackTest", ReplyAction:="http://tempuri.org/IAppCenterService/LoopbackTestResponse")>  _
    Function LoopbackTest(ByVal LoopbackValue As String) As String
    
    ''' <summary>
    ''' List results come back as BindingList so views can bind them without copying.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/GetLicenseKeysForGivenBaseSerialNumber", ReplyAction:="http://tempuri.org/IAppCenterService/GetLicenseKeysForGivenBaseSerialNumberResponse")>  _
    Function GetLicenseKeysForGivenBaseSerialNumber(ByVal TargetBaseSerialNumber As String) As System.ComponentModel.BindingList(Of String)
    
    ''' <summary>
    ''' WCF names request elements after the parameters, so TagValue is sent as an element of that
    ''' name. Renaming the parameter here alone breaks the call.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/GetLicenseKeysForGivenTag", ReplyAction:="http://tempuri.org/IAppCenterService/GetLicenseKeysForGivenTagResponse")>  _
    Function GetLicenseKeysForGivenTag(ByVal TagValue As String) As System.ComponentModel.BindingList(Of String)
    
    ''' <summary>
    ''' TargetDate is sent with its Kind, as RecordedDateTime is, so a Local date and a Utc date
    ''' with the same ticks name different instants to the service.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/GetLicenseKeysActiveAsOfDate", ReplyAction:="http://tempuri.org/IAppCenterService/GetLicenseKeysActiveAsOfDateResponse")>  _
    Function GetLicenseKeysActiveAsOfDate(ByVal TargetDate As Date) As System.ComponentModel.BindingList(Of String)
    
    ''' <summary>
    ''' The reply is read through the License data contract. A nil result element yields Nothing
    ''' rather than an exception.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/GetLicense", ReplyAction:="http://tempuri.org/IAppCenterService/GetLicenseResponse")>  _
    Function GetLicense(ByVal TargetLicenseKey As String) As License
    
    ''' <summary>
    ''' The proxy adds no request identifier, so a call repeated after a timeout reaches the service
    ''' as a new, separate request.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/CreateLicense", ReplyAction:="http://tempuri.org/IAppCenterService/CreateLicenseResponse")>  _
    Function CreateLicense(ByVal TargetBaseSerialNumber As String) As License
    
    ''' <summary>
    ''' Both the argument and the Date result carry a Kind. The result is read from the reply and is
    ''' not compared with TargetExpirationDate.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/SetExpirationDate", ReplyAction:="http://tempuri.org/IAppCenterService/SetExpirationDateResponse")>  _
    Function SetExpirationDate(ByVal TargetLicenseKey As String, ByVal TargetExpirationDate As Date) As Date
    
    ''' <summary>
    ''' Both the argument and the result are 32-bit Integers. A negative NumberOfCreditsToAdd is
    ''' sent unchanged, because the proxy does no range check.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/AddCredits", ReplyAction:="http://tempuri.org/IAppCenterService/AddCreditsResponse")>  _
    Function AddCredits(ByVal TargetLicenseKey As String, ByVal NumberOfCreditsToAdd As Integer) As Integer
    
    ''' <summary>
    ''' A False reply arrives as a normal return value. A service fault surfaces as an exception
    ''' thrown from the client.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/MakeFullLicense", ReplyAction:="http://tempuri.org/IAppCenterService/MakeFullLicenseResponse")>  _
    Function MakeFullLicense(ByVal TargetLicenseKey As String) As Boolean
    
    ''' <summary>
    ''' Like MakeFullLicense, this takes only the key, and the Boolean reply is returned without any
    ''' check.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/DeactivateLicense", ReplyAction:="http://tempuri.org/IAppCenterService/DeactivateLicenseResponse")>  _
    Function DeactivateLicense(ByVal TargetLicenseKey As String) As Boolean
    
    ''' <summary>
    ''' The returned String is the service's reply and is not compared with TagValue by the proxy.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/SetTag", ReplyAction:="http://tempuri.org/IAppCenterService/SetTagResponse")>  _
    Function SetTag(ByVal TargetLicenseKey As String, ByVal TagValue As String) As String
    
    ''' <summary>
    ''' AddBase and RemoveBase have identical parameter lists, so only the Action string tells the
    ''' service which one to run.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/AddBase", ReplyAction:="http://tempuri.org/IAppCenterService/AddBaseResponse")>  _
    Function AddBase(ByVal TargetLicenseKey As String, ByVal BaseSerialNumber As String) As Boolean
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/RemoveBase", ReplyAction:="http://tempuri.org/IAppCenterService/RemoveBaseResponse")>  _
    Function RemoveBase(ByVal TargetLicenseKey As String, ByVal BaseSerialNumber As String) As Boolean
    
    ''' <summary>
    ''' TargetAppID is sent by member name, so a numeric AppIDEnumeration value with no member
    ''' cannot be sent.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/AddApp", ReplyAction:="http://tempuri.org/IAppCenterService/AddAppResponse")>  _
    Function AddApp(ByVal TargetLicenseKey As String, ByVal TargetAppID As Global.AppCenterServiceProxy.AppCenterServiceReference.AppIdentifier.AppIDEnumeration) As Boolean
    
    ''' <summary>
    ''' RemoveApp uses the same name-based encoding of TargetAppID as AddApp.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/RemoveApp", ReplyAction:="http://tempuri.org/IAppCenterService/RemoveAppResponse")>  _
    Function RemoveApp(ByVal TargetLicenseKey As String, ByVal TargetAppID As Global.AppCenterServiceProxy.AppCenterServiceReference.AppIdentifier.AppIDEnumeration) As Boolean
    
    ''' <summary>
    ''' With no parameters, the request carries only an empty wrapper element. The reply is read
    ''' from the element ArchiveLicensesResult, named after the operation.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/ArchiveLicenses", ReplyAction:="http://tempuri.org/IAppCenterService/ArchiveLicensesResponse")>  _
    Function ArchiveLicenses() As String
    
    ''' <summary>
    ''' The member name in the reply is mapped onto the local enum, so a state name that the local
    ''' enum lacks makes the reply fail to deserialize.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/AuthenticateLogin", ReplyAction:="http://tempuri.org/IAppCenterService/AuthenticateLoginResponse")>  _
    Function AuthenticateLogin(ByVal TargetEmailAddress As String) As Global.AppCenterServiceProxy.AppCenterServiceReference.Login.LoginStateEnumeration
    
    ''' <summary>
    ''' TargetLogin is serialized into the request, so changes made by the service reach only the
    ''' returned Login. That is a separate instance, and the argument object stays as it was.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/CreateLogin", ReplyAction:="http://tempuri.org/IAppCenterService/CreateLoginResponse")>  _
    Function CreateLogin(ByVal TargetLogin As Login) As Login
    
    ''' <summary>
    ''' Only the key string goes into the request, not a Login object.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/SendConfirmationEmail", ReplyAction:="http://tempuri.org/IAppCenterService/SendConfirmationEmailResponse")>  _
    Function SendConfirmationEmail(ByVal TargetLoginKey As String) As Boolean
    
    ''' <summary>
    ''' Returns a Login built from the reply. A nil result element gives Nothing.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/ConfirmLogin", ReplyAction:="http://tempuri.org/IAppCenterService/ConfirmLoginResponse")>  _
    Function ConfirmLogin(ByVal TargetConfirmationToken As String) As Global.AppCenterServiceProxy.AppCenterServiceReference.Login
    
    ''' <summary>
    ''' The argument and the result share one enum type. The result is read from the reply and is
    ''' not compared with TargetState.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/SetState", ReplyAction:="http://tempuri.org/IAppCenterService/SetStateResponse")>  _
    Function SetState(ByVal TargetLoginKey As String, ByVal TargetState As Global.AppCenterServiceProxy.AppCenterServiceReference.Login.LoginStateEnumeration) As Global.AppCenterServiceProxy.AppCenterServiceReference.Login.LoginStateEnumeration
    
    ''' <summary>
    ''' The list is deserialized anew from each reply, so two calls never share a BindingList
    ''' instance.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/GetLoginKeys", ReplyAction:="http://tempuri.org/IAppCenterService/GetLoginKeysResponse")>  _
    Function GetLoginKeys() As System.ComponentModel.BindingList(Of String)
    
    ''' <summary>
    ''' Each lookup builds a new Login from its own reply. Two calls for the same address return two
    ''' distinct objects.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/GetLoginForGivenEmailAddress", ReplyAction:="http://tempuri.org/IAppCenterService/GetLoginForGivenEmailAddressResponse")>  _
    Function GetLoginForGivenEmailAddress(ByVal TargetEmailAddress As String) As Login
    
    ''' <summary>
    ''' Keyed by login key rather than by email address; the result is built the same way as
    ''' GetLoginForGivenEmailAddress.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/GetLoginForGivenKey", ReplyAction:="http://tempuri.org/IAppCenterService/GetLoginForGivenKeyResponse")>  _
    Function GetLoginForGivenKey(ByVal TargetLoginKey As String) As Login
    
    ''' <summary>
    ''' The entry is serialized when the call is made, so later property changes do not alter the
    ''' message already sent. Its ExtensionData is written back as well.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAppCenterService/CreateEventLogEntry", ReplyAction:="http://tempuri.org/IAppCenterService/CreateEventLogEntryResponse")>  _
    Function CreateEventLogEntry(ByVal TargetEventLogEntry As EventLogEntry) As Boolean
End Interface

''' <summary>
''' Proxy whose methods each forward one call through the channel, which is opened on first use.
''' After a communication error the client is Faulted: later calls and Close throw, so Abort it and
''' build a new client.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
Public Class AppCenterServiceClient
    Inherits System.ServiceModel.ClientBase(Of Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService)
    Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService
    
    ''' <summary>
    ''' Takes the endpoint from configuration. This throws when the configuration has no endpoint,
    ''' or more than one, for this contract.
    ''' </summary>
    Public Sub New()
        ' Endpoint lookup runs here in the constructor, so a configuration error surfaces when the
        ' client is created, not on its first call.
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Selects the endpoint element with this name from configuration.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String)
        ' Throws when no endpoint element for this contract has the given name.
        MyBase.New(endpointConfigurationName)
    End Sub
    
    ''' <summary>
    ''' Uses the named endpoint element but overrides only its address.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        ' The address string must parse as an absolute URI; a malformed string throws here.
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        ' Unlike a string, an EndpointAddress can also carry an identity and address headers.
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Uses no configuration, so the binding and the address must be set up entirely in code.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        ' Nothing is read from configuration, so settings such as timeouts come from the binding
        ' object alone.
        MyBase.New(binding, remoteAddress)
    End Sub
    
    Public Function LoopbackTest(ByVal LoopbackValue As String) As String Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.LoopbackTest
        ' This forward, like every forward below, uses Channel directly with no error handling, so
        ' faults, timeouts and communication errors reach the caller unchanged.
        Return MyBase.Channel.LoopbackTest(LoopbackValue)
    End Function
    
    Public Function GetLicenseKeysForGivenBaseSerialNumber(ByVal TargetBaseSerialNumber As String) As System.ComponentModel.BindingList(Of String) Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.GetLicenseKeysForGivenBaseSerialNumber
        ' The call runs on the calling thread and blocks it until a reply, a fault or the
        ' binding's send timeout.
        Return MyBase.Channel.GetLicenseKeysForGivenBaseSerialNumber(TargetBaseSerialNumber)
    End Function
    
    Public Function GetLicenseKeysForGivenTag(ByVal TagValue As String) As System.ComponentModel.BindingList(Of String) Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.GetLicenseKeysForGivenTag
        Return MyBase.Channel.GetLicenseKeysForGivenTag(TagValue)
    End Function
    
    Public Function GetLicenseKeysActiveAsOfDate(ByVal TargetDate As Date) As System.ComponentModel.BindingList(Of String) Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.GetLicenseKeysActiveAsOfDate
        Return MyBase.Channel.GetLicenseKeysActiveAsOfDate(TargetDate)
    End Function
    
    Public Function GetLicense(ByVal TargetLicenseKey As String) As Global.AppCenterServiceProxy.AppCenterServiceReference.License Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.GetLicense
        ' The License returned is built from the reply and holds no link back to this client.
        Return MyBase.Channel.GetLicense(TargetLicenseKey)
    End Function
    
    Public Function CreateLicense(ByVal TargetBaseSerialNumber As String) As Global.AppCenterServiceProxy.AppCenterServiceReference.License Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.CreateLicense
        Return MyBase.Channel.CreateLicense(TargetBaseSerialNumber)
    End Function
    
    Public Function SetExpirationDate(ByVal TargetLicenseKey As String, ByVal TargetExpirationDate As Date) As Date Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.SetExpirationDate
        Return MyBase.Channel.SetExpirationDate(TargetLicenseKey, TargetExpirationDate)
    End Function
    
    Public Function AddCredits(ByVal TargetLicenseKey As String, ByVal NumberOfCreditsToAdd As Integer) As Integer Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.AddCredits
        ' The Integer argument and result pass through unchanged; no arithmetic is done here.
        Return MyBase.Channel.AddCredits(TargetLicenseKey, NumberOfCreditsToAdd)
    End Function
    
    Public Function MakeFullLicense(ByVal TargetLicenseKey As String) As Boolean Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.MakeFullLicense
        Return MyBase.Channel.MakeFullLicense(TargetLicenseKey)
    End Function
    
    Public Function DeactivateLicense(ByVal TargetLicenseKey As String) As Boolean Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.DeactivateLicense
        Return MyBase.Channel.DeactivateLicense(TargetLicenseKey)
    End Function
    
    Public Function SetTag(ByVal TargetLicenseKey As String, ByVal TagValue As String) As String Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.SetTag
        Return MyBase.Channel.SetTag(TargetLicenseKey, TagValue)
    End Function
    
    Public Function AddBase(ByVal TargetLicenseKey As String, ByVal BaseSerialNumber As String) As Boolean Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.AddBase
        Return MyBase.Channel.AddBase(TargetLicenseKey, BaseSerialNumber)
    End Function
    
    Public Function RemoveBase(ByVal TargetLicenseKey As String, ByVal BaseSerialNumber As String) As Boolean Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.RemoveBase
        Return MyBase.Channel.RemoveBase(TargetLicenseKey, BaseSerialNumber)
    End Function
    
    Public Function AddApp(ByVal TargetLicenseKey As String, ByVal TargetAppID As Global.AppCenterServiceProxy.AppCenterServiceReference.AppIdentifier.AppIDEnumeration) As Boolean Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.AddApp
        Return MyBase.Channel.AddApp(TargetLicenseKey, TargetAppID)
    End Function
    
    Public Function RemoveApp(ByVal TargetLicenseKey As String, ByVal TargetAppID As Global.AppCenterServiceProxy.AppCenterServiceReference.AppIdentifier.AppIDEnumeration) As Boolean Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.RemoveApp
        Return MyBase.Channel.RemoveApp(TargetLicenseKey, TargetAppID)
    End Function
    
    Public Function ArchiveLicenses() As String Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.ArchiveLicenses
        ' Visual Basic lets a parameterless function be called without parentheses, so this is the
        ' same call as ArchiveLicenses().
        Return MyBase.Channel.ArchiveLicenses
    End Function
    
    Public Function AuthenticateLogin(ByVal TargetEmailAddress As String) As Global.AppCenterServiceProxy.AppCenterServiceReference.Login.LoginStateEnumeration Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.AuthenticateLogin
        Return MyBase.Channel.AuthenticateLogin(TargetEmailAddress)
    End Function
    
    Public Function CreateLogin(ByVal TargetLogin As Global.AppCenterServiceProxy.AppCenterServiceReference.Login) As Global.AppCenterServiceProxy.AppCenterServiceReference.Login Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.CreateLogin
        ' TargetLogin is serialized before the call, and the Login returned is a different object
        ' from it.
        Return MyBase.Channel.CreateLogin(TargetLogin)
    End Function
    
    Public Function SendConfirmationEmail(ByVal TargetLoginKey As String) As Boolean Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.SendConfirmationEmail
        Return MyBase.Channel.SendConfirmationEmail(TargetLoginKey)
    End Function
    
    Public Function ConfirmLogin(ByVal TargetConfirmationToken As String) As Global.AppCenterServiceProxy.AppCenterServiceReference.Login Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.ConfirmLogin
        Return MyBase.Channel.ConfirmLogin(TargetConfirmationToken)
    End Function
    
    Public Function SetState(ByVal TargetLoginKey As String, ByVal TargetState As Global.AppCenterServiceProxy.AppCenterServiceReference.Login.LoginStateEnumeration) As Global.AppCenterServiceProxy.AppCenterServiceReference.Login.LoginStateEnumeration Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.SetState
        Return MyBase.Channel.SetState(TargetLoginKey, TargetState)
    End Function
    
    Public Function GetLoginKeys() As System.ComponentModel.BindingList(Of String) Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.GetLoginKeys
        ' This is the same parameterless call form as ArchiveLicenses. The BindingList comes
        ' straight from the reply.
        Return MyBase.Channel.GetLoginKeys
    End Function
    
    Public Function GetLoginForGivenEmailAddress(ByVal TargetEmailAddress As String) As Global.AppCenterServiceProxy.AppCenterServiceReference.Login Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.GetLoginForGivenEmailAddress
        Return MyBase.Channel.GetLoginForGivenEmailAddress(TargetEmailAddress)
    End Function
    
    Public Function GetLoginForGivenKey(ByVal TargetLoginKey As String) As Global.AppCenterServiceProxy.AppCenterServiceReference.Login Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.GetLoginForGivenKey
        Return MyBase.Channel.GetLoginForGivenKey(TargetLoginKey)
    End Function
    
    Public Function CreateEventLogEntry(ByVal TargetEventLogEntry As Global.AppCenterServiceProxy.AppCenterServiceReference.EventLogEntry) As Boolean Implements Global.AppCenterServiceProxy.AppCenterServiceReference.IAppCenterService.CreateEventLogEntry
        ' Returns only the service's Boolean. The entry passed in is not modified by the call.
        Return MyBase.Channel.CreateEventLogEntry(TargetEventLogEntry)
    End Function
End Class
End Namespace
