
''' <summary>
''' Defines four serializable data contracts, WebAppIdentifier, Credential, Participant and
''' SessionHeader, each keeping its values in private backing fields behind public properties that
''' the data-contract serializer reads and writes. Every data-member setter compares the incoming
''' value with the stored one and, only when they differ, stores it and calls RaisePropertyChanged,
''' which raises the INotifyPropertyChanged event with the property's name. Value-typed members use
''' Equals and strings or object members use Object.ReferenceEquals, so the two kinds decide
''' "changed" differently. None of the classes declares a constructor or validation, so unset
''' members keep their type defaults (Nothing, 0, False, Date.MinValue, the enum's zero value).
''' Members the serializer cannot match are held in ExtensionData and written back on the next
''' serialization.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="WebAppIdentifier", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class WebAppIdentifier
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' NonSerialized keeps this field out of runtime formatting of the Serializable class;
    ''' data-contract serialization reaches unknown members through the ExtensionData property
    ''' instead.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets a formatter-based deserialization accept a stream that lacks this field,
    ''' leaving it at the enum's zero value rather than failing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private WebAppIDField As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private WebAppIDNameField As String
    
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            ' Unlike the data-member setters, this one has no change check and raises no event.
            Me.extensionDataField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Because DataMember sits on the property, the serializer goes through this getter and setter,
    ''' and the wire name is the property name; renaming the property changes the contract.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property WebAppID() As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration
        Get
            Return Me.WebAppIDField
        End Get
        Set
            ' Enum Equals compares underlying values. Assigning the same member twice raises the
            ' event only on the first assignment, and reassigning the current value does nothing
            ' at all.
            If (Me.WebAppIDField.Equals(value) <> true) Then
                Me.WebAppIDField = value
                Me.RaisePropertyChanged("WebAppID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property WebAppIDName() As String
        Get
            Return Me.WebAppIDNameField
        End Get
        Set
            ' ReferenceEquals tests identity, not text. Nothing to Nothing raises nothing, while
            ' Nothing to an empty string raises. A different String instance holding the same
            ' characters as the stored one also raises, even though nothing visible changed.
            If (Object.ReferenceEquals(Me.WebAppIDNameField, value) <> true) Then
                Me.WebAppIDNameField = value
                Me.RaisePropertyChanged("WebAppIDName")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Handlers run synchronously inside the setter that changed the value, after the field is
    ''' already updated, so a handler reading the property sees the new value.
    ''' </summary>
    Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Protected, so only this class and derived classes raise the event; with no subscribers,
    ''' RaiseEvent does nothing and no check for Nothing is needed.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' The string passed in must match the property name exactly, since listeners such as
        ' bindings match on it; renaming a property without updating its string silently stops
        ' notifications.
        RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' The DataContract Name fixes the wire name as Credential regardless of the VB class name;
''' changing Name or Namespace breaks matching with the other side of the contract.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Credential", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class Credential
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AdHocOptionsField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AssemblyNameField As String
    
    ''' <summary>
    ''' When never set or absent from the stream, this stays Date.MinValue; nothing here ties it to
    ''' IsAuthenticated.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AuthenticationDateTimeField As Date
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private CredentialTypeField As PollModels.Credential.CredentialTypeEnumeration
    
    ''' <summary>
    ''' Defaults to False, and the class never derives it from other members; whoever fills the
    ''' object decides it.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsAuthenticatedField As Boolean
    
    ''' <summary>
    ''' The key strings below are stored exactly as given, with no format, length or emptiness
    ''' check; Nothing is accepted and kept.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionAdminKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SubscriptionKeyField As String
    
    ''' <summary>
    ''' Uses the same enum type as WebAppIdentifier.WebAppID, but the two objects are not linked, so
    ''' setting one never updates the other.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private WebAppIDField As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration
    
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Without an Order setting, the data-contract serializer writes these members in alphabetical
    ''' order of their names, which here is also their declaration order.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AdHocOptions() As String
        Get
            Return Me.AdHocOptionsField
        End Get
        Set
            ' Identity comparison: assigning a freshly built string with the same options text
            ' still raises AdHocOptions.
            If (Object.ReferenceEquals(Me.AdHocOptionsField, value) <> true) Then
                Me.AdHocOptionsField = value
                Me.RaisePropertyChanged("AdHocOptions")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AssemblyName() As String
        Get
            Return Me.AssemblyNameField
        End Get
        Set
            ' Same reference check as the other strings; setting Nothing when the field already
            ' holds Nothing raises nothing.
            If (Object.ReferenceEquals(Me.AssemblyNameField, value) <> true) Then
                Me.AssemblyNameField = value
                Me.RaisePropertyChanged("AssemblyName")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AuthenticationDateTime() As Date
        Get
            Return Me.AuthenticationDateTimeField
        End Get
        Set
            ' DateTime Equals compares ticks only and ignores Kind. If the stored value is 10:00
            ' Local and 10:00 Utc is assigned, the ticks match, so nothing is stored, no event
            ' fires and the old Kind remains.
            If (Me.AuthenticationDateTimeField.Equals(value) <> true) Then
                Me.AuthenticationDateTimeField = value
                Me.RaisePropertyChanged("AuthenticationDateTime")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property CredentialType() As PollModels.Credential.CredentialTypeEnumeration
        Get
            Return Me.CredentialTypeField
        End Get
        Set
            ' Raises only when the enum's underlying value differs from the stored one.
            If (Me.CredentialTypeField.Equals(value) <> true) Then
                Me.CredentialTypeField = value
                Me.RaisePropertyChanged("CredentialType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsAuthenticated() As Boolean
        Get
            Return Me.IsAuthenticatedField
        End Get
        Set
            ' Boolean Equals means the event fires only on an actual flip between False and True.
            If (Me.IsAuthenticatedField.Equals(value) <> true) Then
                Me.IsAuthenticatedField = value
                Me.RaisePropertyChanged("IsAuthenticated")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantKey() As String
        Get
            Return Me.ParticipantKeyField
        End Get
        Set
            ' Credential and Participant both carry a ParticipantKey, but neither class reads the
            ' other, so keeping them consistent is the caller's job.
            If (Object.ReferenceEquals(Me.ParticipantKeyField, value) <> true) Then
                Me.ParticipantKeyField = value
                Me.RaisePropertyChanged("ParticipantKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SessionAdminKey() As String
        Get
            Return Me.SessionAdminKeyField
        End Get
        Set
            ' As with every string member here, no trimming or normalizing is done before the
            ' identity comparison.
            If (Object.ReferenceEquals(Me.SessionAdminKeyField, value) <> true) Then
                Me.SessionAdminKeyField = value
                Me.RaisePropertyChanged("SessionAdminKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SessionKey() As String
        Get
            Return Me.SessionKeyField
        End Get
        Set
            ' SessionHeader also has a SessionKey; the two are separate fields with no link in
            ' this code.
            If (Object.ReferenceEquals(Me.SessionKeyField, value) <> true) Then
                Me.SessionKeyField = value
                Me.RaisePropertyChanged("SessionKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SubscriptionKey() As String
        Get
            Return Me.SubscriptionKeyField
        End Get
        Set
            ' An empty string and Nothing count as different values here, so switching between
            ' them raises SubscriptionKey.
            If (Object.ReferenceEquals(Me.SubscriptionKeyField, value) <> true) Then
                Me.SubscriptionKeyField = value
                Me.RaisePropertyChanged("SubscriptionKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property WebAppID() As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration
        Get
            Return Me.WebAppIDField
        End Get
        Set
            ' Same enum comparison as in WebAppIdentifier; equal underlying values are treated as
            ' unchanged.
            If (Me.WebAppIDField.Equals(value) <> true) Then
                Me.WebAppIDField = value
                Me.RaisePropertyChanged("WebAppID")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Each instance owns its own subscriber list; copying values into another Credential does not
    ''' carry handlers across.
    ''' </summary>
    Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' The argument object is created on every call, including calls with no subscribers.
        RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Wire name Participant in the same contract namespace as the other classes here.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Participant", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class Participant
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' The address is kept as a plain string; no format validation happens in this class.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private InvitationEmailField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TagField As String
    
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
    Public Property InvitationEmail() As String
        Get
            Return Me.InvitationEmailField
        End Get
        Set
            ' Assigning a different instance with identical text still raises InvitationEmail,
            ' because only identity is compared.
            If (Object.ReferenceEquals(Me.InvitationEmailField, value) <> true) Then
                Me.InvitationEmailField = value
                Me.RaisePropertyChanged("InvitationEmail")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantKey() As String
        Get
            Return Me.ParticipantKeyField
        End Get
        Set
            ' Nothing is rejected here; a Nothing or empty key is stored and reported like any
            ' other change.
            If (Object.ReferenceEquals(Me.ParticipantKeyField, value) <> true) Then
                Me.ParticipantKeyField = value
                Me.RaisePropertyChanged("ParticipantKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Tag() As String
        Get
            Return Me.TagField
        End Get
        Set
            ' Tag is free text to this class; it is stored unchanged and never interpreted.
            If (Object.ReferenceEquals(Me.TagField, value) <> true) Then
                Me.TagField = value
                Me.RaisePropertyChanged("Tag")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Only the property setters raise this event; ExtensionData changes are silent.
    ''' </summary>
    Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' Sender is always this Participant, so a handler shared across instances can tell which
        ' one changed.
        RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Wire name SessionHeader. It has the most members of these contracts, and setting one never
''' resets or recalculates any other.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="SessionHeader", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class SessionHeader
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' The ActivePoll fields are independent values; changing ActivePollSlideOrdinal does not clear
    ''' or update the other ActivePoll members.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ActivePollPollingDispositionField As PollModels.Slide.PollingDispositionEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ActivePollResponseCollectionTypeField As PollModels.Slide.ResponseCollectionTypeEnumeration
    
    ''' <summary>
    ''' A plain Integer with no range check; negative values are stored as given, and nothing
    ''' compares it to MostRecentPollResponseCountPerAnswer.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ActivePollSlideAnswerCountField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ActivePollSlideMediaAssetLocatorField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ActivePollSlideOrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ActivePollSlideTypeField As PollModels.Slide.SlideTypeEnumeration
    
    ''' <summary>
    ''' The field is typed by the class AudienceView, which shares the property's name. Changes made
    ''' inside the referenced object are not reported through this class's event, since no handler
    ''' is attached to it.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AudienceViewField As AudienceView
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsRemoteControlEnabledField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsTemplateSessionField As Boolean
    
    ''' <summary>
    ''' Held as a String, not a Date, so it is compared by reference and never parsed or checked for
    ''' validity in this class.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LastModifiedDateField As String
    
    ''' <summary>
    ''' This and SearchKeyValuePairs are single strings; no splitting or parsing happens here, so
    ''' their internal format is set by whoever fills them.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MetadataKeyValuePairsField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MostRecentPollResponseCountPerAnswerField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantViewField As ParticipantView
    
    ''' <summary>
    ''' PollCount and SlideCount are independent integers; nothing here keeps ActivePollSlideOrdinal
    ''' within SlideCount or PollCount within any other count.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollCountField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollingStateField As PollModels.Session.PollingStateEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PresenterViewField As PresenterView
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResponseInputTypeField As PollModels.Session.ResponseInputTypeEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SearchKeyValuePairsField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionNameField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionTypeField As PollModels.Session.SessionTypeEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideCountField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideShowStateField As PollModels.Session.SlideShowStateEnumeration
    
    ''' <summary>
    ''' Defaults to 0 when absent, which this class cannot tell apart from a real count of zero.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private WebParticipantCountField As Integer
    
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
    Public Property ActivePollPollingDisposition() As PollModels.Slide.PollingDispositionEnumeration
        Get
            Return Me.ActivePollPollingDispositionField
        End Get
        Set
            ' Enum comparison by underlying value; reassigning the current disposition raises
            ' nothing.
            If (Me.ActivePollPollingDispositionField.Equals(value) <> true) Then
                Me.ActivePollPollingDispositionField = value
                Me.RaisePropertyChanged("ActivePollPollingDisposition")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ActivePollResponseCollectionType() As PollModels.Slide.ResponseCollectionTypeEnumeration
        Get
            Return Me.ActivePollResponseCollectionTypeField
        End Get
        Set
            If (Me.ActivePollResponseCollectionTypeField.Equals(value) <> true) Then
                Me.ActivePollResponseCollectionTypeField = value
                Me.RaisePropertyChanged("ActivePollResponseCollectionType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ActivePollSlideAnswerCount() As Integer
        Get
            Return Me.ActivePollSlideAnswerCountField
        End Get
        Set
            ' Integer Equals: setting 4 when 4 is stored raises nothing, while setting 5 stores it
            ' and raises ActivePollSlideAnswerCount.
            If (Me.ActivePollSlideAnswerCountField.Equals(value) <> true) Then
                Me.ActivePollSlideAnswerCountField = value
                Me.RaisePropertyChanged("ActivePollSlideAnswerCount")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ActivePollSlideMediaAssetLocator() As String
        Get
            Return Me.ActivePollSlideMediaAssetLocatorField
        End Get
        Set
            ' Identity check on the locator string, so equal text in a new instance still counts
            ' as a change.
            If (Object.ReferenceEquals(Me.ActivePollSlideMediaAssetLocatorField, value) <> true) Then
                Me.ActivePollSlideMediaAssetLocatorField = value
                Me.RaisePropertyChanged("ActivePollSlideMediaAssetLocator")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ActivePollSlideOrdinal() As Integer
        Get
            Return Me.ActivePollSlideOrdinalField
        End Get
        Set
            ' No bounds check against SlideCount; any Integer, including 0 or negatives, is
            ' stored.
            If (Me.ActivePollSlideOrdinalField.Equals(value) <> true) Then
                Me.ActivePollSlideOrdinalField = value
                Me.RaisePropertyChanged("ActivePollSlideOrdinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ActivePollSlideType() As PollModels.Slide.SlideTypeEnumeration
        Get
            Return Me.ActivePollSlideTypeField
        End Get
        Set
            If (Me.ActivePollSlideTypeField.Equals(value) <> true) Then
                Me.ActivePollSlideTypeField = value
                Me.RaisePropertyChanged("ActivePollSlideType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AudienceView() As AudienceView
        Get
            Return Me.AudienceViewField
        End Get
        Set
            ' A different AudienceView instance always raises, even one with identical contents;
            ' mutating the stored instance in place raises nothing here.
            If (Object.ReferenceEquals(Me.AudienceViewField, value) <> true) Then
                Me.AudienceViewField = value
                Me.RaisePropertyChanged("AudienceView")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsRemoteControlEnabled() As Boolean
        Get
            Return Me.IsRemoteControlEnabledField
        End Get
        Set
            If (Me.IsRemoteControlEnabledField.Equals(value) <> true) Then
                Me.IsRemoteControlEnabledField = value
                Me.RaisePropertyChanged("IsRemoteControlEnabled")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsTemplateSession() As Boolean
        Get
            Return Me.IsTemplateSessionField
        End Get
        Set
            If (Me.IsTemplateSessionField.Equals(value) <> true) Then
                Me.IsTemplateSessionField = value
                Me.RaisePropertyChanged("IsTemplateSession")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property LastModifiedDate() As String
        Get
            Return Me.LastModifiedDateField
        End Get
        Set
            ' Because the date is a string, a differently built string with the same text still
            ' raises LastModifiedDate.
            If (Object.ReferenceEquals(Me.LastModifiedDateField, value) <> true) Then
                Me.LastModifiedDateField = value
                Me.RaisePropertyChanged("LastModifiedDate")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MetadataKeyValuePairs() As String
        Get
            Return Me.MetadataKeyValuePairsField
        End Get
        Set
            If (Object.ReferenceEquals(Me.MetadataKeyValuePairsField, value) <> true) Then
                Me.MetadataKeyValuePairsField = value
                Me.RaisePropertyChanged("MetadataKeyValuePairs")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MostRecentPollResponseCountPerAnswer() As String
        Get
            Return Me.MostRecentPollResponseCountPerAnswerField
        End Get
        Set
            ' The per-answer counts travel as one opaque string; updating
            ' ActivePollSlideAnswerCount does not touch it, and the reverse holds too.
            If (Object.ReferenceEquals(Me.MostRecentPollResponseCountPerAnswerField, value) <> true) Then
                Me.MostRecentPollResponseCountPerAnswerField = value
                Me.RaisePropertyChanged("MostRecentPollResponseCountPerAnswer")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantView() As ParticipantView
        Get
            Return Me.ParticipantViewField
        End Get
        Set
            ' Same reference rule as AudienceView: replacing the object raises, while editing it
            ' in place does not.
            If (Object.ReferenceEquals(Me.ParticipantViewField, value) <> true) Then
                Me.ParticipantViewField = value
                Me.RaisePropertyChanged("ParticipantView")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollCount() As Integer
        Get
            Return Me.PollCountField
        End Get
        Set
            ' Only a different integer raises PollCount; SlideCount is unaffected.
            If (Me.PollCountField.Equals(value) <> true) Then
                Me.PollCountField = value
                Me.RaisePropertyChanged("PollCount")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollingState() As PollModels.Session.PollingStateEnumeration
        Get
            Return Me.PollingStateField
        End Get
        Set
            ' PollingState and SlideShowState are separate enums, and this class enforces no
            ' combination between them.
            If (Me.PollingStateField.Equals(value) <> true) Then
                Me.PollingStateField = value
                Me.RaisePropertyChanged("PollingState")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PresenterView() As PresenterView
        Get
            Return Me.PresenterViewField
        End Get
        Set
            ' Assigning Nothing over a stored PresenterView raises the event; assigning Nothing
            ' again raises nothing.
            If (Object.ReferenceEquals(Me.PresenterViewField, value) <> true) Then
                Me.PresenterViewField = value
                Me.RaisePropertyChanged("PresenterView")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ResponseInputType() As PollModels.Session.ResponseInputTypeEnumeration
        Get
            Return Me.ResponseInputTypeField
        End Get
        Set
            If (Me.ResponseInputTypeField.Equals(value) <> true) Then
                Me.ResponseInputTypeField = value
                Me.RaisePropertyChanged("ResponseInputType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SearchKeyValuePairs() As String
        Get
            Return Me.SearchKeyValuePairsField
        End Get
        Set
            If (Object.ReferenceEquals(Me.SearchKeyValuePairsField, value) <> true) Then
                Me.SearchKeyValuePairsField = value
                Me.RaisePropertyChanged("SearchKeyValuePairs")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SessionKey() As String
        Get
            Return Me.SessionKeyField
        End Get
        Set
            ' Equal key text in a new String instance still raises SessionKey, because identity,
            ' not content, is compared.
            If (Object.ReferenceEquals(Me.SessionKeyField, value) <> true) Then
                Me.SessionKeyField = value
                Me.RaisePropertyChanged("SessionKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SessionName() As String
        Get
            Return Me.SessionNameField
        End Get
        Set
            If (Object.ReferenceEquals(Me.SessionNameField, value) <> true) Then
                Me.SessionNameField = value
                Me.RaisePropertyChanged("SessionName")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SessionType() As PollModels.Session.SessionTypeEnumeration
        Get
            Return Me.SessionTypeField
        End Get
        Set
            If (Me.SessionTypeField.Equals(value) <> true) Then
                Me.SessionTypeField = value
                Me.RaisePropertyChanged("SessionType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SlideCount() As Integer
        Get
            Return Me.SlideCountField
        End Get
        Set
            ' A plain value comparison; nothing updates PollCount or the ActivePoll fields when
            ' this changes.
            If (Me.SlideCountField.Equals(value) <> true) Then
                Me.SlideCountField = value
                Me.RaisePropertyChanged("SlideCount")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SlideShowState() As PollModels.Session.SlideShowStateEnumeration
        Get
            Return Me.SlideShowStateField
        End Get
        Set
            If (Me.SlideShowStateField.Equals(value) <> true) Then
                Me.SlideShowStateField = value
                Me.RaisePropertyChanged("SlideShowState")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property WebParticipantCount() As Integer
        Get
            Return Me.WebParticipantCountField
        End Get
        Set
            ' The count is stored as given with no lower bound, so the class accepts any Integer.
            If (Me.WebParticipantCountField.Equals(value) <> true) Then
                Me.WebParticipantCountField = value
                Me.RaisePropertyChanged("WebParticipantCount")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Subscribers receive one event per changed property; bulk updates that set many members raise
    ''' one event for each member that actually changed.
    ''' </summary>
    Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' Sender is this SessionHeader and the name is the one the setter passed in, so listeners
        ' can filter by property.
        RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
