' Carries merged per-question response summaries and their per-answer rows between a caller and a
' remote polling service, and provides a client that forwards the service contract's operations
' over a WCF channel. A MergedResponseSummary owns a BindingList of MergedAnswerResponseSummary
' rows. Both types raise PropertyChanged only when a setter sees a changed value, so they can be
' bound straight to UI lists and grids. The client class has no fields of its own: each call goes
' through ClientBase's Channel, so credentials, session keys and subscription keys must be passed
' explicitly on every call. Option Strict forbids implicit narrowing conversions and late binding
' throughout.
Option Strict On
Option Explicit On



''' <summary>
''' The DataContract Name and Namespace must match the contract the service uses, or
''' DataContractSerializer will not map incoming data onto this type. Serializable also allows
''' formatter-based serialization of the same fields. DebuggerStepThrough makes the debugger step
''' over these accessors instead of into them.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="MergedResponseSummary", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class MergedResponseSummary
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Holds any wire members this type does not declare, so they are written back unchanged when
    ''' the object is sent to the service again. NonSerialized keeps it out of formatter-based
    ''' serialization, so only DataContractSerializer round-trips it, through IExtensibleDataObject.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets formatter deserialization succeed when a stream lacks this field, which
    ''' then stays Nothing. The same holds for every OptionalField member in both classes.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MasterSlideExternalIDField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MasterSlideKeyField As String
    
    ''' <summary>
    ''' The getter returns this same list instance, so callers who add or remove rows change this
    ''' summary directly. Those edits raise the list's own ListChanged event, not this class's
    ''' PropertyChanged.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MergedAnswerResponseSummariesField As System.ComponentModel.BindingList(Of MergedAnswerResponseSummary)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private QuestionImageFilePathField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private QuestionTextField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideImageURLField As String
    
    ''' <summary>
    ''' Browsable(false) hides the property from property grids and designers. It has no DataMember,
    ''' so it is not written as an element of its own; DataContractSerializer fills and reads it
    ''' through IExtensibleDataObject. Unlike the other setters, this one raises no PropertyChanged.
    ''' </summary>
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MasterSlideExternalID() As String
        Get
            Return Me.MasterSlideExternalIDField
        End Get
        Set
            ' ReferenceEquals compares string instances, not text. Assigning a newly built "A"
            ' while the field holds a different "A" instance still stores it and raises the event,
            ' whereas assigning Nothing over Nothing raises nothing. The field is stored before
            ' the event, so handlers that read the property see the new value.
            If (Object.ReferenceEquals(Me.MasterSlideExternalIDField, value) <> true) Then
                Me.MasterSlideExternalIDField = value
                Me.RaisePropertyChanged("MasterSlideExternalID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MasterSlideKey() As String
        Get
            Return Me.MasterSlideKeyField
        End Get
        Set
            If (Object.ReferenceEquals(Me.MasterSlideKeyField, value) <> true) Then
                Me.MasterSlideKeyField = value
                Me.RaisePropertyChanged("MasterSlideKey")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' DataMember on the property means DataContractSerializer goes through this setter when it
    ''' fills a received object, before any caller has had a chance to attach a handler.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MergedAnswerResponseSummaries() As System.ComponentModel.BindingList(Of MergedAnswerResponseSummary)
        Get
            Return Me.MergedAnswerResponseSummariesField
        End Get
        Set
            ' The same reference test applies to the list. A different BindingList holding
            ' identical rows counts as a change, while re-assigning the same instance after
            ' editing it raises nothing.
            If (Object.ReferenceEquals(Me.MergedAnswerResponseSummariesField, value) <> true) Then
                Me.MergedAnswerResponseSummariesField = value
                Me.RaisePropertyChanged("MergedAnswerResponseSummaries")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property QuestionImageFilePath() As String
        Get
            Return Me.QuestionImageFilePathField
        End Get
        Set
            If (Object.ReferenceEquals(Me.QuestionImageFilePathField, value) <> true) Then
                Me.QuestionImageFilePathField = value
                Me.RaisePropertyChanged("QuestionImageFilePath")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property QuestionText() As String
        Get
            Return Me.QuestionTextField
        End Get
        Set
            If (Object.ReferenceEquals(Me.QuestionTextField, value) <> true) Then
                Me.QuestionTextField = value
                Me.RaisePropertyChanged("QuestionText")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SlideImageURL() As String
        Get
            Return Me.SlideImageURLField
        End Get
        Set
            If (Object.ReferenceEquals(Me.SlideImageURLField, value) <> true) Then
                Me.SlideImageURLField = value
                Me.RaisePropertyChanged("SlideImageURL")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Protected, so a derived class can raise the event for its own properties. Each setter passes
    ''' its name as a string literal, so renaming a property without updating that literal leaves
    ''' bindings listening for the old name.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' RaiseEvent does nothing when no handler is attached. Handlers run synchronously on the
        ' setter's thread, and an exception thrown by a handler propagates out of the setter after
        ' the field has already been updated.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' A single answer row. It uses the same contract namespace as MergedResponseSummary, so its
''' instances deserialize inside that class's MergedAnswerResponseSummaries list.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="MergedAnswerResponseSummary", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class MergedAnswerResponseSummary
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Plays the same round-trip role as in MergedResponseSummary: it holds unknown wire members
    ''' and is kept out of formatter serialization.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerGroupNameField As String
    
    ''' <summary>
    ''' For the value-type fields here, a member missing from the incoming data leaves the default
    ''' False or 0. That cannot be told apart from an explicit False or 0 sent by the service.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerIsCorrectField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerLabelField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerOrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerPointsField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerTextField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerWeightField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResponseCountField As Integer
    
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerGroupName() As String
        Get
            Return Me.AnswerGroupNameField
        End Get
        Set
            If (Object.ReferenceEquals(Me.AnswerGroupNameField, value) <> true) Then
                Me.AnswerGroupNameField = value
                Me.RaisePropertyChanged("AnswerGroupName")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerIsCorrect() As Boolean
        Get
            Return Me.AnswerIsCorrectField
        End Get
        Set
            ' Boolean.Equals compares values. Setting True twice on a fresh object raises the
            ' event once: the first call changes False to True, and the second finds the values
            ' equal and skips.
            If (Me.AnswerIsCorrectField.Equals(value) <> true) Then
                Me.AnswerIsCorrectField = value
                Me.RaisePropertyChanged("AnswerIsCorrect")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerLabel() As String
        Get
            Return Me.AnswerLabelField
        End Get
        Set
            If (Object.ReferenceEquals(Me.AnswerLabelField, value) <> true) Then
                Me.AnswerLabelField = value
                Me.RaisePropertyChanged("AnswerLabel")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerOrdinal() As Integer
        Get
            Return Me.AnswerOrdinalField
        End Get
        Set
            ' Integer.Equals compares values, as in every numeric setter of this class. Going from
            ' 0 to 3 raises AnswerOrdinal, while setting 3 again stores nothing and raises
            ' nothing.
            If (Me.AnswerOrdinalField.Equals(value) <> true) Then
                Me.AnswerOrdinalField = value
                Me.RaisePropertyChanged("AnswerOrdinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerPoints() As Integer
        Get
            Return Me.AnswerPointsField
        End Get
        Set
            If (Me.AnswerPointsField.Equals(value) <> true) Then
                Me.AnswerPointsField = value
                Me.RaisePropertyChanged("AnswerPoints")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerText() As String
        Get
            Return Me.AnswerTextField
        End Get
        Set
            If (Object.ReferenceEquals(Me.AnswerTextField, value) <> true) Then
                Me.AnswerTextField = value
                Me.RaisePropertyChanged("AnswerText")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerWeight() As Integer
        Get
            Return Me.AnswerWeightField
        End Get
        Set
            If (Me.AnswerWeightField.Equals(value) <> true) Then
                Me.AnswerWeightField = value
                Me.RaisePropertyChanged("AnswerWeight")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' No range check is made, so a negative count is stored and raises the event like any other
    ''' change.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ResponseCount() As Integer
        Get
            Return Me.ResponseCountField
        End Get
        Set
            If (Me.ResponseCountField.Equals(value) <> true) Then
                Me.ResponseCountField = value
                Me.RaisePropertyChanged("ResponseCount")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' This is a separate copy of the helper in MergedResponseSummary. The two classes share no
    ''' base, so a change here does not affect the other.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Derives from ClientBase and also implements the contract interface, so an instance can be passed
''' wherever that interface is expected. Each member is a one-line pass-through to Channel with no
''' local validation or caching. Once the underlying channel faults, further calls throw, and a new
''' client instance is needed.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
Public Class DorravoCloudServiceClient
    Inherits System.ServiceModel.ClientBase(Of Global.PollCloudServiceProxy.DorravoProServiceReference.IDorravoCloudService)
    Implements Global.PollCloudServiceProxy.DorravoProServiceReference.IDorravoCloudService
    
    ''' <summary>
    ''' Uses the single endpoint in the application configuration for this contract. ClientBase
    ''' throws InvalidOperationException when configuration has no such endpoint or more than one.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Selects the configured endpoint element whose name attribute equals
    ''' endpointConfigurationName, which resolves the ambiguity when several endpoints exist for the
    ''' contract.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub
    
    ''' <summary>
    ''' Takes binding and behaviors from the named configuration entry but sends to remoteAddress
    ''' instead of the configured address.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Same as the string overload, but an EndpointAddress can also carry identity and address
    ''' headers.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Needs no configuration file at all: the binding and address supplied here fully define the
    ''' endpoint.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' The first access to MyBase.Channel creates and opens the channel, and later calls reuse it.
    ''' The returned enumeration value comes from the service and is not inspected here. Service
    ''' faults and transport errors surface as exceptions from this call.
    ''' </summary>
    Public Function AuthenticateLogin(ByVal TargetEmailAddress As String) As LoginLoginStateEnumeration Implements IDorravoCloudService.AuthenticateLogin
        Return MyBase.Channel.AuthenticateLogin(TargetEmailAddress)
    End Function
    
    ''' <summary>
    ''' Serializes TargetLogin and returns the Login the service sends back as a separate
    ''' deserialized object. The argument is not updated, so callers should continue with the
    ''' returned instance.
    ''' </summary>
    Public Function CreateLogin(ByVal TargetLogin As Login) As Login Implements IDorravoCloudService.CreateLogin
        Return MyBase.Channel.CreateLogin(TargetLogin)
    End Function
    
    Public Function SendConfirmationEmail(ByVal TargetLoginKey As String) As Boolean Implements IDorravoCloudService.SendConfirmationEmail
        Return MyBase.Channel.SendConfirmationEmail(TargetLoginKey)
    End Function
    
    Public Function ConfirmLogin(ByVal TargetConfirmationToken As String) As Login Implements IDorravoCloudService.ConfirmLogin
        Return MyBase.Channel.ConfirmLogin(TargetConfirmationToken)
    End Function
    
    Public Function SetState(ByVal TargetLoginKey As String, ByVal TargetState As LoginLoginStateEnumeration) As LoginLoginStateEnumeration Implements IDorravoCloudService.SetState
        Return MyBase.Channel.SetState(TargetLoginKey, TargetState)
    End Function
    
    ''' <summary>
    ''' Each call yields a new BindingList built from the response, so edits to it stay local and
    ''' never reach the service.
    ''' </summary>
    Public Function GetLoginKeys() As System.ComponentModel.BindingList(Of String) Implements IDorravoCloudService.GetLoginKeys
        Return MyBase.Channel.GetLoginKeys
    End Function
    
    Public Function GetLoginForGivenEmailAddress(ByVal TargetEmailAddress As String) As Login Implements IDorravoCloudService.GetLoginForGivenEmailAddress
        Return MyBase.Channel.GetLoginForGivenEmailAddress(TargetEmailAddress)
    End Function
    
    Public Function GetLoginForGivenKey(ByVal TargetLoginKey As String) As Login Implements IDorravoCloudService.GetLoginForGivenKey
        Return MyBase.Channel.GetLoginForGivenKey(TargetLoginKey)
    End Function
    
    ''' <summary>
    ''' The string travels to the service and back with no processing on this side.
    ''' </summary>
    Public Function LicenseLoopback(ByVal TargetValue As String) As String Implements IDorravoCloudService.LicenseLoopback
        Return MyBase.Channel.LicenseLoopback(TargetValue)
    End Function
    
    Public Function GetSubscriptionHeadersForGivenSubscriptionPrimaryEmail(ByVal TargetSubscriptionPrimaryEmail As String) As System.ComponentModel.BindingList(Of SubscriptionHeader) Implements IDorravoCloudService.GetSubscriptionHeadersForGivenSubscriptionPrimaryEmail
        Return MyBase.Channel.GetSubscriptionHeadersForGivenSubscriptionPrimaryEmail(TargetSubscriptionPrimaryEmail)
    End Function
    
    Public Function GetSubscriptionHeadersForGivenTag(ByVal TargetSubscriptionTag As String) As System.ComponentModel.BindingList(Of SubscriptionHeader) Implements IDorravoCloudService.GetSubscriptionHeadersForGivenTag
        Return MyBase.Channel.GetSubscriptionHeadersForGivenTag(TargetSubscriptionTag)
    End Function
    
    ''' <summary>
    ''' DataContractSerializer writes a Date with its Kind: Utc gets a Z suffix, Local gets an
    ''' offset and Unspecified gets neither. The Kind of the argument therefore changes how the
    ''' service reads this cutoff.
    ''' </summary>
    Public Function GetSubscriptionHeadersExpiringOnOrAfterDate(ByVal TargetSubscriptionExpirationDate As Date) As System.ComponentModel.BindingList(Of SubscriptionHeader) Implements IDorravoCloudService.GetSubscriptionHeadersExpiringOnOrAfterDate
        Return MyBase.Channel.GetSubscriptionHeadersExpiringOnOrAfterDate(TargetSubscriptionExpirationDate)
    End Function
    
    Public Function GetSubscriptionHeadersForGivenAccessKey(ByVal TargetAccessKey As String) As System.ComponentModel.BindingList(Of SubscriptionHeader) Implements IDorravoCloudService.GetSubscriptionHeadersForGivenAccessKey
        Return MyBase.Channel.GetSubscriptionHeadersForGivenAccessKey(TargetAccessKey)
    End Function
    
    Public Function CreateSubscription(ByVal TargetSubscription As Subscription) As Subscription Implements IDorravoCloudService.CreateSubscription
        Return MyBase.Channel.CreateSubscription(TargetSubscription)
    End Function
    
    Public Function SendSubscriptionConfirmationEmail(ByVal TargetSubscriptionKey As String) As Boolean Implements IDorravoCloudService.SendSubscriptionConfirmationEmail
        Return MyBase.Channel.SendSubscriptionConfirmationEmail(TargetSubscriptionKey)
    End Function
    
    Public Function ConfirmSubscription(ByVal TargetConfirmationToken As String) As Subscription Implements IDorravoCloudService.ConfirmSubscription
        Return MyBase.Channel.ConfirmSubscription(TargetConfirmationToken)
    End Function
    
    Public Function SendSubscriptionLoginEmail(ByVal TargetSubscriptionKey As String) As Boolean Implements IDorravoCloudService.SendSubscriptionLoginEmail
        Return MyBase.Channel.SendSubscriptionLoginEmail(TargetSubscriptionKey)
    End Function
    
    Public Function SendSubscriptionJoinEmail(ByVal TargetSubscriptionKey As String) As Boolean Implements IDorravoCloudService.SendSubscriptionJoinEmail
        Return MyBase.Channel.SendSubscriptionJoinEmail(TargetSubscriptionKey)
    End Function
    
    ''' <summary>
    ''' The client caches no credential. The Credential returned by AuthenticateSessionAdmin or a
    ''' join method must be kept by the caller and passed to each call that takes one.
    ''' </summary>
    Public Function SendSessionSummaryEmail(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Boolean Implements IDorravoCloudService.SendSessionSummaryEmail
        Return MyBase.Channel.SendSessionSummaryEmail(TargetCredential, TargetSessionKey)
    End Function
    
    Public Function SendSubscriptionExpirationAlertEmail(ByVal TargetCredential As Credential, ByVal TargetSubscriptionKey As String) As Boolean Implements IDorravoCloudService.SendSubscriptionExpirationAlertEmail
        Return MyBase.Channel.SendSubscriptionExpirationAlertEmail(TargetCredential, TargetSubscriptionKey)
    End Function
    
    Public Function SendExpiredSubscriptionLoginAttemptAlertEmail(ByVal TargetCredential As Credential, ByVal TargetSubscriptionKey As String) As Boolean Implements IDorravoCloudService.SendExpiredSubscriptionLoginAttemptAlertEmail
        Return MyBase.Channel.SendExpiredSubscriptionLoginAttemptAlertEmail(TargetCredential, TargetSubscriptionKey)
    End Function
    
    Public Function GetSubscription(ByVal TargetSubscriptionKey As String) As Subscription Implements IDorravoCloudService.GetSubscription
        Return MyBase.Channel.GetSubscription(TargetSubscriptionKey)
    End Function
    
    ''' <summary>
    ''' These Subs return nothing, so the only local sign of a failure is an exception from the
    ''' channel. Reading the change back requires another call such as GetSubscription.
    ''' </summary>
    Public Sub SetIsVerified(ByVal TargetSubscriptionKey As String, ByVal TargetIsVerified As Boolean) Implements IDorravoCloudService.SetIsVerified
        MyBase.Channel.SetIsVerified(TargetSubscriptionKey, TargetIsVerified)
    End Sub
    
    Public Sub SetAccessKey(ByVal TargetSubscriptionKey As String, ByVal TargetAccessKey As String) Implements IDorravoCloudService.SetAccessKey
        MyBase.Channel.SetAccessKey(TargetSubscriptionKey, TargetAccessKey)
    End Sub
    
    Public Sub SetPrimaryEmail(ByVal TargetSubscriptionKey As String, ByVal TargetPrimaryEmail As String) Implements IDorravoCloudService.SetPrimaryEmail
        MyBase.Channel.SetPrimaryEmail(TargetSubscriptionKey, TargetPrimaryEmail)
    End Sub
    
    Public Sub SetPrimaryEmailPassword(ByVal TargetSubscriptionKey As String, ByVal TargetPrimaryEmailPassword As String) Implements IDorravoCloudService.SetPrimaryEmailPassword
        MyBase.Channel.SetPrimaryEmailPassword(TargetSubscriptionKey, TargetPrimaryEmailPassword)
    End Sub
    
    ''' <summary>
    ''' The same Date Kind rule as GetSubscriptionHeadersExpiringOnOrAfterDate applies to
    ''' TargetExpirationDate.
    ''' </summary>
    Public Sub SetExpirationDate(ByVal TargetSubscriptionKey As String, ByVal TargetExpirationDate As Date) Implements IDorravoCloudService.SetExpirationDate
        MyBase.Channel.SetExpirationDate(TargetSubscriptionKey, TargetExpirationDate)
    End Sub
    
    Public Sub SetTag(ByVal TargetSubscriptionKey As String, ByVal TargetTag As String) Implements IDorravoCloudService.SetTag
        MyBase.Channel.SetTag(TargetSubscriptionKey, TargetTag)
    End Sub
    
    ''' <summary>
    ''' The enum is serialized by member name, so a value cast from an integer that matches no
    ''' defined member makes DataContractSerializer throw before anything is sent.
    ''' </summary>
    Public Sub AddWebApp(ByVal TargetSubscriptionKey As String, ByVal TargetWebAppId As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration) Implements IDorravoCloudService.AddWebApp
        MyBase.Channel.AddWebApp(TargetSubscriptionKey, TargetWebAppId)
    End Sub
    
    Public Sub RemoveWebApp(ByVal TargetSubscriptionKey As String, ByVal TargetWebAppId As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration) Implements IDorravoCloudService.RemoveWebApp
        MyBase.Channel.RemoveWebApp(TargetSubscriptionKey, TargetWebAppId)
    End Sub
    
    Public Sub SetMaxSessionAdmins(ByVal TargetSubscriptionKey As String, ByVal TargetMaxSessionAdmins As Integer) Implements IDorravoCloudService.SetMaxSessionAdmins
        MyBase.Channel.SetMaxSessionAdmins(TargetSubscriptionKey, TargetMaxSessionAdmins)
    End Sub
    
    Public Sub AddSessionAdmin(ByVal TargetSubscriptionKey As String, ByVal TargetSessionAdmin As SessionAdmin) Implements IDorravoCloudService.AddSessionAdmin
        MyBase.Channel.AddSessionAdmin(TargetSubscriptionKey, TargetSessionAdmin)
    End Sub
    
    Public Sub RemoveSessionAdmin(ByVal TargetSubscriptionKey As String, ByVal TargetSessionAdmin As SessionAdmin) Implements IDorravoCloudService.RemoveSessionAdmin
        MyBase.Channel.RemoveSessionAdmin(TargetSubscriptionKey, TargetSessionAdmin)
    End Sub
    
    ''' <summary>
    ''' The second argument is forwarded unchanged as this operation's integer. No range check
    ''' happens here, so zero or negative values reach the service as given.
    ''' </summary>
    Public Sub SetMaxWebParticipants(ByVal TargetSubscriptionKey As String, ByVal TargetMaxSessionAdmins As Integer) Implements IDorravoCloudService.SetMaxWebParticipants
        MyBase.Channel.SetMaxWebParticipants(TargetSubscriptionKey, TargetMaxSessionAdmins)
    End Sub
    
    ''' <summary>
    ''' Both the option name and its value are plain strings passed as given. What names are
    ''' accepted, and what happens on an unknown one, is for the service to decide.
    ''' </summary>
    Public Sub SetAdHocOption(ByVal TargetSubscriptionKey As String, ByVal TargetAdHocOptionName As String, ByVal TargetAdHocOptionValue As String) Implements IDorravoCloudService.SetAdHocOption
        MyBase.Channel.SetAdHocOption(TargetSubscriptionKey, TargetAdHocOptionName, TargetAdHocOptionValue)
    End Sub
    
    ''' <summary>
    ''' Returns the Credential that later session, polling and report calls take as their first
    ''' argument.
    ''' </summary>
    Public Function AuthenticateSessionAdminUsingAccessKey(ByVal TargetAccessKey As String, ByVal TargetPassword As String) As Credential Implements IDorravoCloudService.AuthenticateSessionAdminUsingAccessKey
        Return MyBase.Channel.AuthenticateSessionAdminUsingAccessKey(TargetAccessKey, TargetPassword)
    End Function
    
    Public Function AuthenticateSessionAdmin(ByVal TargetEmailAddress As String, ByVal TargetPassword As String) As Credential Implements IDorravoCloudService.AuthenticateSessionAdmin
        Return MyBase.Channel.AuthenticateSessionAdmin(TargetEmailAddress, TargetPassword)
    End Function
    
    ''' <summary>
    ''' The four arguments are forwarded in order. The web-app enum must be a defined member, as
    ''' with AddWebApp, and the returned Credential feeds later calls.
    ''' </summary>
    Public Function JoinParticipantToPollingSessionUsingAccessKey(ByVal TargetAccessKey As String, ByVal TargetWebAppID As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration, ByVal TargetSessionKey As String, ByVal TargetParticipant As Participant) As Credential Implements IDorravoCloudService.JoinParticipantToPollingSessionUsingAccessKey
        Return MyBase.Channel.JoinParticipantToPollingSessionUsingAccessKey(TargetAccessKey, TargetWebAppID, TargetSessionKey, TargetParticipant)
    End Function
    
    Public Function JoinParticipantToPollingSession(ByVal TargetSubscriptionKey As String, ByVal TargetWebAppID As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration, ByVal TargetSessionKey As String, ByVal TargetParticipant As Participant) As Credential Implements IDorravoCloudService.JoinParticipantToPollingSession
        Return MyBase.Channel.JoinParticipantToPollingSession(TargetSubscriptionKey, TargetWebAppID, TargetSessionKey, TargetParticipant)
    End Function
    
    ''' <summary>
    ''' Unlike the two join methods above, no Participant is sent: only the subscription key, web
    ''' app and session key.
    ''' </summary>
    Public Function JoinParticipantGroupToPollingSession(ByVal TargetSubscriptionKey As String, ByVal TargetWebAppID As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration, ByVal TargetSessionKey As String) As Credential Implements IDorravoCloudService.JoinParticipantGroupToPollingSession
        Return MyBase.Channel.JoinParticipantGroupToPollingSession(TargetSubscriptionKey, TargetWebAppID, TargetSessionKey)
    End Function
    
    ''' <summary>
    ''' The credential and session-type enum are forwarded unchanged, and the header list is built
    ''' fresh for each call.
    ''' </summary>
    Public Function GetSessionHeaders(ByVal TargetCredential As Credential, ByVal TargetSessionType As PollModels.Session.SessionTypeEnumeration) As System.ComponentModel.BindingList(Of SessionHeader) Implements IDorravoCloudService.GetSessionHeaders
        Return MyBase.Channel.GetSessionHeaders(TargetCredential, TargetSessionType)
    End Function
    
    Public Function GetMasterSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Session Implements IDorravoCloudService.GetMasterSession
        Return MyBase.Channel.GetMasterSession(TargetCredential, TargetSessionKey)
    End Function
    
    Public Function PutMasterSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSession As Session) As Session Implements IDorravoCloudService.PutMasterSession
        Return MyBase.Channel.PutMasterSession(TargetCredential, TargetSessionKey, TargetSession)
    End Function
    
    Public Function GetTemplateSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Session Implements IDorravoCloudService.GetTemplateSession
        Return MyBase.Channel.GetTemplateSession(TargetCredential, TargetSessionKey)
    End Function
    
    Public Function PutTemplateSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSession As Session) As Session Implements IDorravoCloudService.PutTemplateSession
        Return MyBase.Channel.PutTemplateSession(TargetCredential, TargetSessionKey, TargetSession)
    End Function
    
    ''' <summary>
    ''' Move takes one session key while Copy takes separate source and destination session keys.
    ''' All of these are Strings, so swapped arguments compile silently and reach the service in the
    ''' wrong roles.
    ''' </summary>
    Public Sub MoveTemplateSession(ByVal TargetCredential As Credential, ByVal SourceSubscriptionKey As String, ByVal DestinationSubscriptionKey As String, ByVal TargetSessionKey As String) Implements IDorravoCloudService.MoveTemplateSession
        MyBase.Channel.MoveTemplateSession(TargetCredential, SourceSubscriptionKey, DestinationSubscriptionKey, TargetSessionKey)
    End Sub
    
    Public Sub CopyTemplateSession(ByVal TargetCredential As Credential, ByVal SourceSubscriptionKey As String, ByVal DestinationSubscriptionKey As String, ByVal SourceSessionKey As String, ByVal DestinationSessionKey As String) Implements IDorravoCloudService.CopyTemplateSession
        MyBase.Channel.CopyTemplateSession(TargetCredential, SourceSubscriptionKey, DestinationSubscriptionKey, SourceSessionKey, DestinationSessionKey)
    End Sub
    
    Public Function GetPollingSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Session Implements IDorravoCloudService.GetPollingSession
        Return MyBase.Channel.GetPollingSession(TargetCredential, TargetSessionKey)
    End Function
    
    Public Function PutPollingSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSession As Session) As Session Implements IDorravoCloudService.PutPollingSession
        Return MyBase.Channel.PutPollingSession(TargetCredential, TargetSessionKey, TargetSession)
    End Function
    
    ''' <summary>
    ''' Sends only a template session key. The Session returned is the one the service created, and
    ''' the caller needs its key for the polling calls that follow.
    ''' </summary>
    Public Function CreatePollingSession(ByVal TargetCredential As Credential, ByVal TargetTemplateSessionKey As String) As Session Implements IDorravoCloudService.CreatePollingSession
        Return MyBase.Channel.CreatePollingSession(TargetCredential, TargetTemplateSessionKey)
    End Function
    
    ''' <summary>
    ''' Takes only the credential, so no template is involved in building the returned Session.
    ''' </summary>
    Public Function CreateAdHocPollingSession(ByVal TargetCredential As Credential) As Session Implements IDorravoCloudService.CreateAdHocPollingSession
        Return MyBase.Channel.CreateAdHocPollingSession(TargetCredential)
    End Function
    
    Public Sub ActivatePollingSession(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String) Implements IDorravoCloudService.ActivatePollingSession
        MyBase.Channel.ActivatePollingSession(TargetCredential, TargetPollingSessionKey)
    End Sub
    
    ''' <summary>
    ''' Passes no session key, so the service has only the credential to identify what to
    ''' deactivate.
    ''' </summary>
    Public Sub DeactivatePollingSession(ByVal TargetCredential As Credential) Implements IDorravoCloudService.DeactivatePollingSession
        MyBase.Channel.DeactivatePollingSession(TargetCredential)
    End Sub
    
    ''' <summary>
    ''' The whole BindingList is serialized as one collection in one message, and
    ''' DataContractSerializer keeps the order of its items.
    ''' </summary>
    Public Sub SaveMetadataToPollingSession(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal TargetMetadataKeyValuePairs As System.ComponentModel.BindingList(Of MetadataKeyValuePair)) Implements IDorravoCloudService.SaveMetadataToPollingSession
        MyBase.Channel.SaveMetadataToPollingSession(TargetCredential, TargetPollingSessionKey, TargetMetadataKeyValuePairs)
    End Sub
    
    Public Sub RegisterParticipantToActivePollingSession(ByVal TargetCredential As Credential, ByVal TargetParticipant As Participant) Implements IDorravoCloudService.RegisterParticipantToActivePollingSession
        MyBase.Channel.RegisterParticipantToActivePollingSession(TargetCredential, TargetParticipant)
    End Sub
    
    ''' <summary>
    ''' The slide ordinal and show state are forwarded without any bounds check on this side.
    ''' </summary>
    Public Sub ShowSlide(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSlideOrdinal As Integer, ByVal TargetSlideShowState As PollModels.Session.SlideShowStateEnumeration) Implements IDorravoCloudService.ShowSlide
        MyBase.Channel.ShowSlide(TargetCredential, TargetSessionKey, TargetSlideOrdinal, TargetSlideShowState)
    End Sub
    
    Public Sub OpenPolling(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal TargetPollingSlideOrdinal As Integer) Implements IDorravoCloudService.OpenPolling
        MyBase.Channel.OpenPolling(TargetCredential, TargetPollingSessionKey, TargetPollingSlideOrdinal)
    End Sub
    
    ''' <summary>
    ''' The returned Integer comes from the service; this side neither supplies nor checks an answer
    ''' count.
    ''' </summary>
    Public Function OpenAdHocPollingWithDefaultAnswerCount(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String) As Integer Implements IDorravoCloudService.OpenAdHocPollingWithDefaultAnswerCount
        Return MyBase.Channel.OpenAdHocPollingWithDefaultAnswerCount(TargetCredential, TargetPollingSessionKey)
    End Function
    
    ''' <summary>
    ''' AnswerCount is not validated locally, so zero or negative counts are passed through to the
    ''' service.
    ''' </summary>
    Public Function OpenAdHocPolling(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal AnswerCount As Integer) As Integer Implements IDorravoCloudService.OpenAdHocPolling
        Return MyBase.Channel.OpenAdHocPolling(TargetCredential, TargetPollingSessionKey, AnswerCount)
    End Function
    
    ''' <summary>
    ''' Open, close and reset are independent forwarding calls, and this class enforces no order
    ''' among them. Any required sequence is checked only by the service.
    ''' </summary>
    Public Sub ClosePolling(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String) Implements IDorravoCloudService.ClosePolling
        MyBase.Channel.ClosePolling(TargetCredential, TargetPollingSessionKey)
    End Sub
    
    Public Sub ResetPollingToIdle(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String) Implements IDorravoCloudService.ResetPollingToIdle
        MyBase.Channel.ResetPollingToIdle(TargetCredential, TargetPollingSessionKey)
    End Sub
    
    Public Sub SetAudienceView(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetAudienceView As AudienceView) Implements IDorravoCloudService.SetAudienceView
        MyBase.Channel.SetAudienceView(TargetCredential, TargetSessionKey, TargetAudienceView)
    End Sub
    
    Public Sub SetPresenterView(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetPresenterView As PresenterView) Implements IDorravoCloudService.SetPresenterView
        MyBase.Channel.SetPresenterView(TargetCredential, TargetSessionKey, TargetPresenterView)
    End Sub
    
    Public Function GetPollingSessionHeader(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As SessionHeader Implements IDorravoCloudService.GetPollingSessionHeader
        Return MyBase.Channel.GetPollingSessionHeader(TargetCredential, TargetSessionKey)
    End Function
    
    Public Sub SetIsRemoteControlEnabled(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetIsRemoteControlEnabled As Boolean) Implements IDorravoCloudService.SetIsRemoteControlEnabled
        MyBase.Channel.SetIsRemoteControlEnabled(TargetCredential, TargetSessionKey, TargetIsRemoteControlEnabled)
    End Sub
    
    ''' <summary>
    ''' The entire response list travels in a single message, so a very large list is subject to the
    ''' binding's message-size limits.
    ''' </summary>
    Public Sub RecordResponses(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal TargetResponses As System.ComponentModel.BindingList(Of Response)) Implements IDorravoCloudService.RecordResponses
        MyBase.Channel.RecordResponses(TargetCredential, TargetPollingSessionKey, TargetResponses)
    End Sub
    
    ''' <summary>
    ''' Same as RecordResponses, except the poll ordinal is sent explicitly alongside the list.
    ''' </summary>
    Public Sub RecordResponsesForPollOrdinal(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal TargetPollOrdinal As Integer, ByVal TargetResponses As System.ComponentModel.BindingList(Of Response)) Implements IDorravoCloudService.RecordResponsesForPollOrdinal
        MyBase.Channel.RecordResponsesForPollOrdinal(TargetCredential, TargetPollingSessionKey, TargetPollOrdinal, TargetResponses)
    End Sub
    
    Public Sub RecordTextMessages(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal TargetTextMessages As System.ComponentModel.BindingList(Of TextMessage)) Implements IDorravoCloudService.RecordTextMessages
        MyBase.Channel.RecordTextMessages(TargetCredential, TargetPollingSessionKey, TargetTextMessages)
    End Sub
    
    ''' <summary>
    ''' All five arguments are forwarded unchanged. The Date Kind rule applies to
    ''' RecordedSinceDateTime, and the meaning of MaxCount and the Boolean filter is decided by the
    ''' service.
    ''' </summary>
    Public Function GetTextMessages(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal RecordedSinceDateTime As Date, ByVal MaxCount As Integer, ByVal GetOnlyThoseAvailableForDisplay As Boolean) As System.ComponentModel.BindingList(Of TextMessage) Implements IDorravoCloudService.GetTextMessages
        Return MyBase.Channel.GetTextMessages(TargetCredential, TargetPollingSessionKey, RecordedSinceDateTime, MaxCount, GetOnlyThoseAvailableForDisplay)
    End Function
    
    Public Function GetTextMessage(ByVal TargetCredential As Credential, ByVal TargetTextMessageKey As String) As TextMessage Implements IDorravoCloudService.GetTextMessage
        Return MyBase.Channel.GetTextMessage(TargetCredential, TargetTextMessageKey)
    End Function
    
    ''' <summary>
    ''' Both the key and the full TextMessage are sent. The returned TextMessage is a separate
    ''' deserialized object, not the argument.
    ''' </summary>
    Public Function PutTextMessage(ByVal TargetCredential As Credential, ByVal TargetTextMessageKey As String, ByVal TargetTextMessage As TextMessage) As TextMessage Implements IDorravoCloudService.PutTextMessage
        Return MyBase.Channel.PutTextMessage(TargetCredential, TargetTextMessageKey, TargetTextMessage)
    End Function
    
    ''' <summary>
    ''' Returns a String whose content is defined by the service. The report creators further down
    ''' are Subs and return nothing.
    ''' </summary>
    Public Function CreateResponsesPerAnswerReport(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As String Implements IDorravoCloudService.CreateResponsesPerAnswerReport
        Return MyBase.Channel.CreateResponsesPerAnswerReport(TargetCredential, TargetSessionKey)
    End Function
    
    Public Function CreateParticipantResponseSummaryReport(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As String Implements IDorravoCloudService.CreateParticipantResponseSummaryReport
        Return MyBase.Channel.CreateParticipantResponseSummaryReport(TargetCredential, TargetSessionKey)
    End Function
    
    ''' <summary>
    ''' Returns nothing to the caller, unlike the two Create methods above that return a String.
    ''' </summary>
    Public Sub CreateWeightedCorrectPerSlideBySlideGroupReport(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) Implements IDorravoCloudService.CreateWeightedCorrectPerSlideBySlideGroupReport
        MyBase.Channel.CreateWeightedCorrectPerSlideBySlideGroupReport(TargetCredential, TargetSessionKey)
    End Sub
    
    ''' <summary>
    ''' The definition object is serialized whole into the request, and nothing is returned.
    ''' </summary>
    Public Sub CreateSessionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetSessionComparisonReportDefinition As SessionComparisonReportDefinition) Implements IDorravoCloudService.CreateSessionComparisonReport
        MyBase.Channel.CreateSessionComparisonReport(TargetCredential, TargetSessionComparisonReportDefinition)
    End Sub
    
    Public Sub CreateQuestionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetQuestionComparisonReportDefinition As QuestionComparisonReportDefinition) Implements IDorravoCloudService.CreateQuestionComparisonReport
        MyBase.Channel.CreateQuestionComparisonReport(TargetCredential, TargetQuestionComparisonReportDefinition)
    End Sub
    
    Public Sub CreateMasterQuestionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetMasterQuestionComparisonReportDefinition As MasterQuestionComparisonReportDefinition) Implements IDorravoCloudService.CreateMasterQuestionComparisonReport
        MyBase.Channel.CreateMasterQuestionComparisonReport(TargetCredential, TargetMasterQuestionComparisonReportDefinition)
    End Sub
    
    Public Sub CreateMasterQuestionMergeReport(ByVal TargetCredential As Credential, ByVal TargetMasterQuestionMergeReportDefinition As MasterQuestionMergeReportDefinition) Implements IDorravoCloudService.CreateMasterQuestionMergeReport
        MyBase.Channel.CreateMasterQuestionMergeReport(TargetCredential, TargetMasterQuestionMergeReportDefinition)
    End Sub
    
    ''' <summary>
    ''' The Get...Report methods below each take a report key string rather than a session key.
    ''' </summary>
    Public Function GetReportHeaders(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As System.ComponentModel.BindingList(Of ReportHeader) Implements IDorravoCloudService.GetReportHeaders
        Return MyBase.Channel.GetReportHeaders(TargetCredential, TargetSessionKey)
    End Function
    
    Public Function GetParticipantResponseSummaryReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As ParticipantResponseSummaryReport Implements IDorravoCloudService.GetParticipantResponseSummaryReport
        Return MyBase.Channel.GetParticipantResponseSummaryReport(TargetCredential, TargetReportKey)
    End Function
    
    Public Function GetResponsesPerAnswerReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As ResponsesPerAnswerReport Implements IDorravoCloudService.GetResponsesPerAnswerReport
        Return MyBase.Channel.GetResponsesPerAnswerReport(TargetCredential, TargetReportKey)
    End Function
    
    Public Function GetWeightedCorrectPerSlideBySlideGroupReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As WeightedCorrectPerSlideBySlideGroupReport Implements IDorravoCloudService.GetWeightedCorrectPerSlideBySlideGroupReport
        Return MyBase.Channel.GetWeightedCorrectPerSlideBySlideGroupReport(TargetCredential, TargetReportKey)
    End Function
    
    Public Function GetSessionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As SessionComparisonReport Implements IDorravoCloudService.GetSessionComparisonReport
        Return MyBase.Channel.GetSessionComparisonReport(TargetCredential, TargetReportKey)
    End Function
    
    Public Function GetQuestionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As QuestionComparisonReport Implements IDorravoCloudService.GetQuestionComparisonReport
        Return MyBase.Channel.GetQuestionComparisonReport(TargetCredential, TargetReportKey)
    End Function
    
    ''' <summary>
    ''' No check is made here that the key belongs to a report of this kind. Any mismatch is for the
    ''' service to detect and report as a fault.
    ''' </summary>
    Public Function GetMasterQuestionMergeReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As MasterQuestionMergeReport Implements IDorravoCloudService.GetMasterQuestionMergeReport
        Return MyBase.Channel.GetMasterQuestionMergeReport(TargetCredential, TargetReportKey)
    End Function
End Class
