' Defines the serializable data contracts a client uses to exchange poll sessions with a remote
' service. A Session holds a PresenterView, participant and audience views, and lists of polls,
' slides, slide groups, metadata pairs and search pairs; Poll, MetadataKeyValuePair and
' PresenterView carry their own scalar fields and lists. Every class follows one pattern: a
' private backing field per member, a public property marked as a data member that the serializer
' reads and writes, and a setter that stores the value and raises PropertyChanged only when it
' differs from the stored one. Each class also keeps an ExtensionData bag so incoming members
' these contracts do not declare survive a read-then-write round trip. Nested objects and lists
' are held by reference, so an edit made through one holder is seen by every holder of the same
' instance.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization



''' <summary>
''' Carries the presenter-facing settings of a session: one message per state, an answer-count type
''' and a default answer count. The contract name is fixed by the attribute, so renaming the class
''' does not change the wire name, but the contract namespace must match what the service emits or
''' the serializer will not recognise the element.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="PresenterView", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class PresenterView
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Holds elements found in incoming data that match no declared member here. NonSerialized
    ''' keeps it out of Serializable-attribute formatting, so only the data contract serializer
    ''' carries it, through the ExtensionData property below.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets formatters that honour the Serializable attribute read streams lacking
    ''' this field without failing; the field then keeps its default, here the zero value of the
    ''' enumeration.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerCountTypeField As PollModels.PresenterView.AnswerCountTypeEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ClosedStateMessageField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DefaultAnswerCountField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IdleStateMessageField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private OpenStateMessageField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PresenterMessageField As String
    
    ''' <summary>
    ''' Leaves every field at its default: strings Nothing, numbers zero, Booleans False. The data
    ''' contract serializer does not run this constructor when it builds an object from incoming
    ''' data, so any setup added here would be skipped for received instances.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Implements IExtensibleDataObject: the serializer puts unknown members here on read and
    ''' writes them back on write, so a PresenterView received with extra members and sent back
    ''' keeps them. Unlike the data members, this setter raises no change notification.
    ''' </summary>
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    ''' <summary>
    ''' DataMember without a Name uses the property name as the element name, so renaming the
    ''' property breaks compatibility with the service. With no Order set, members are written
    ''' alphabetically, which is the order the properties appear in.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerCountType() As PollModels.PresenterView.AnswerCountTypeEnumeration
        Get
            Return Me.AnswerCountTypeField
        End Get
        Set
            ' Value-type members compare with Equals, so assigning the value already held is a
            ' no-op and raises no event; assigning a different enumeration value stores it and
            ' notifies once.
            If (Me.AnswerCountTypeField.Equals(value) <> true) Then
                Me.AnswerCountTypeField = value
                Me.RaisePropertyChanged("AnswerCountType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ClosedStateMessage() As String
        Get
            Return Me.ClosedStateMessageField
        End Get
        Set
            ' Strings compare by reference, not content: reassigning the same instance does
            ' nothing, but a distinct String with the same characters, such as one built by
            ' concatenation, is stored and still raises PropertyChanged. Assigning Nothing when
            ' the field is already Nothing is a no-op.
            If (Object.ReferenceEquals(Me.ClosedStateMessageField, value) <> true) Then
                Me.ClosedStateMessageField = value
                Me.RaisePropertyChanged("ClosedStateMessage")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DefaultAnswerCount() As Integer
        Get
            Return Me.DefaultAnswerCountField
        End Get
        Set
            ' An Integer equal to the stored one, such as 4 over 4, is ignored; 5 over 4 stores 5
            ' and notifies. There is no range check, so zero or negative counts are kept as given.
            If (Me.DefaultAnswerCountField.Equals(value) <> true) Then
                Me.DefaultAnswerCountField = value
                Me.RaisePropertyChanged("DefaultAnswerCount")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IdleStateMessage() As String
        Get
            Return Me.IdleStateMessageField
        End Get
        Set
            If (Object.ReferenceEquals(Me.IdleStateMessageField, value) <> true) Then
                Me.IdleStateMessageField = value
                Me.RaisePropertyChanged("IdleStateMessage")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property OpenStateMessage() As String
        Get
            Return Me.OpenStateMessageField
        End Get
        Set
            If (Object.ReferenceEquals(Me.OpenStateMessageField, value) <> true) Then
                Me.OpenStateMessageField = value
                Me.RaisePropertyChanged("OpenStateMessage")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PresenterMessage() As String
        Get
            Return Me.PresenterMessageField
        End Get
        Set
            If (Object.ReferenceEquals(Me.PresenterMessageField, value) <> true) Then
                Me.PresenterMessageField = value
                Me.RaisePropertyChanged("PresenterMessage")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Bindings and other listeners subscribe here; each data member setter raises it after
    ''' updating the field, so a handler that reads the property sees the new value.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Takes the property name as a literal string, which must match the property exactly or bound
    ''' controls will not refresh. VB RaiseEvent does nothing when there are no subscribers, so no
    ''' null check is needed. Protected so a subclass can notify for its own members.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' One session: identity and naming strings, state enumerations, counters and flags, the presenter,
''' participant and audience view objects, and lists of polls, slides, slide groups, metadata pairs
''' and search pairs. A change inside a nested object or list raises that object's own notification,
''' not this class's PropertyChanged; only replacing a reference through a setter notifies here.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Session", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class Session
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' As in PresenterView, keeps undeclared incoming members for round trips and is left out of
    ''' Serializable-attribute formatting.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ActivePollSlideMediaAssetLocatorField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ActivePollSlideOrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AudienceViewField As AudienceView
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsRemoteControlEnabledField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsTemplateSessionField As Boolean
    
    ''' <summary>
    ''' Kept as text, not Date: nothing here parses or validates it, so callers must agree with the
    ''' service on its format, and the setter compares string references, not points in time.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LastModifiedDateField As String
    
    ''' <summary>
    ''' Every BindingList member starts as Nothing after construction and stays Nothing unless
    ''' assigned or present in incoming data, so callers must check for Nothing before adding items.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MetadataKeyValuePairsField As System.ComponentModel.BindingList(Of MetadataKeyValuePair)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private OriginalSessionKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantViewField As ParticipantView
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollingStateField As PollModels.Session.PollingStateEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollsField As System.ComponentModel.BindingList(Of Poll)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PresenterViewField As PresenterView
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResponseInputTypeField As PollModels.Session.ResponseInputTypeEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SearchKeyValuePairsField As System.ComponentModel.BindingList(Of SearchKeyValuePair)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionNameField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionTypeField As PollModels.Session.SessionTypeEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideGroupsField As System.ComponentModel.BindingList(Of SlideGroup)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideShowStateField As PollModels.Session.SlideShowStateEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlidesField As System.ComponentModel.BindingList(Of Slide)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private WebParticipantCountField As Integer
    
    ''' <summary>
    ''' Lists and nested views all remain Nothing after this constructor; counters are zero and
    ''' flags False.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ActivePollSlideMediaAssetLocator() As String
        Get
            Return Me.ActivePollSlideMediaAssetLocatorField
        End Get
        Set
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
            ' A plain Integer with no check against the Slides or Polls lists, so an ordinal that
            ' matches no slide is stored and notified like any other.
            If (Me.ActivePollSlideOrdinalField.Equals(value) <> true) Then
                Me.ActivePollSlideOrdinalField = value
                Me.RaisePropertyChanged("ActivePollSlideOrdinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AudienceView() As AudienceView
        Get
            Return Me.AudienceViewField
        End Get
        Set
            ' Nested views compare by reference: assigning a newly received AudienceView notifies
            ' even when its contents equal the old one, while editing the current AudienceView in
            ' place never reaches this setter.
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
            If (Object.ReferenceEquals(Me.LastModifiedDateField, value) <> true) Then
                Me.LastModifiedDateField = value
                Me.RaisePropertyChanged("LastModifiedDate")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MetadataKeyValuePairs() As System.ComponentModel.BindingList(Of MetadataKeyValuePair)
        Get
            Return Me.MetadataKeyValuePairsField
        End Get
        Set
            ' Replacing the list instance notifies; Add, Remove or item edits on the existing
            ' BindingList raise its ListChanged event instead, so listeners that need both must
            ' subscribe to each.
            If (Object.ReferenceEquals(Me.MetadataKeyValuePairsField, value) <> true) Then
                Me.MetadataKeyValuePairsField = value
                Me.RaisePropertyChanged("MetadataKeyValuePairs")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property OriginalSessionKey() As String
        Get
            Return Me.OriginalSessionKeyField
        End Get
        Set
            If (Object.ReferenceEquals(Me.OriginalSessionKeyField, value) <> true) Then
                Me.OriginalSessionKeyField = value
                Me.RaisePropertyChanged("OriginalSessionKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantView() As ParticipantView
        Get
            Return Me.ParticipantViewField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ParticipantViewField, value) <> true) Then
                Me.ParticipantViewField = value
                Me.RaisePropertyChanged("ParticipantView")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollingState() As PollModels.Session.PollingStateEnumeration
        Get
            Return Me.PollingStateField
        End Get
        Set
            If (Me.PollingStateField.Equals(value) <> true) Then
                Me.PollingStateField = value
                Me.RaisePropertyChanged("PollingState")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Polls() As System.ComponentModel.BindingList(Of Poll)
        Get
            Return Me.PollsField
        End Get
        Set
            ' Same rule as the other lists: a new Polls instance notifies here, while a poll added
            ' to or removed from the current list does not.
            If (Object.ReferenceEquals(Me.PollsField, value) <> true) Then
                Me.PollsField = value
                Me.RaisePropertyChanged("Polls")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PresenterView() As PresenterView
        Get
            Return Me.PresenterViewField
        End Get
        Set
            ' Assigning the same PresenterView instance again is ignored; a change to its messages
            ' notifies on the PresenterView itself, not on this Session.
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
    Public Property SearchKeyValuePairs() As System.ComponentModel.BindingList(Of SearchKeyValuePair)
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
            ' Stored by reference like the other strings; nothing here requires it to be non-empty
            ' or to differ from OriginalSessionKey.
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
    Public Property SlideGroups() As System.ComponentModel.BindingList(Of SlideGroup)
        Get
            Return Me.SlideGroupsField
        End Get
        Set
            If (Object.ReferenceEquals(Me.SlideGroupsField, value) <> true) Then
                Me.SlideGroupsField = value
                Me.RaisePropertyChanged("SlideGroups")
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
    Public Property Slides() As System.ComponentModel.BindingList(Of Slide)
        Get
            Return Me.SlidesField
        End Get
        Set
            ' Slides, SlideGroups and SearchKeyValuePairs follow the list rule above; nothing here
            ' links slide entries to ActivePollSlideOrdinal or to Poll.SlideOrdinal.
            If (Object.ReferenceEquals(Me.SlidesField, value) <> true) Then
                Me.SlidesField = value
                Me.RaisePropertyChanged("Slides")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property WebParticipantCount() As Integer
        Get
            Return Me.WebParticipantCountField
        End Get
        Set
            ' No lower bound: a negative count would be stored and notified like any other change.
            If (Me.WebParticipantCountField.Equals(value) <> true) Then
                Me.WebParticipantCountField = value
                Me.RaisePropertyChanged("WebParticipantCount")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Each class declares its own event and raise helper rather than sharing a base, so a change
    ''' to notification behaviour must be repeated in all four classes.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' One metadata entry: a key, a text value, a data-type enumeration, a required flag, and a list of
''' allowed values with a flag saying whether the value must come from that list. None of these
''' rules is enforced here: MetadataValue is stored as text whatever MetadataValueDataType says, and
''' neither IsRequired nor MustUseMetadataKeyPossibleValues restricts what MetadataValue accepts.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="MetadataKeyValuePair", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class MetadataKeyValuePair
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsRequiredField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MetadataKeyField As String
    
    ''' <summary>
    ''' Nothing until assigned; when MustUseMetadataKeyPossibleValues is True and this list is
    ''' Nothing or empty, no check here rejects a value.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MetadataKeyPossibleValuesField As System.ComponentModel.BindingList(Of MetadataKeyPossibleValue)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MetadataValueField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MetadataValueDataTypeField As PollModels.MetadataKeyValuePair.MetadataValueDataTypeEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MustUseMetadataKeyPossibleValuesField As Boolean
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsRequired() As Boolean
        Get
            Return Me.IsRequiredField
        End Get
        Set
            If (Me.IsRequiredField.Equals(value) <> true) Then
                Me.IsRequiredField = value
                Me.RaisePropertyChanged("IsRequired")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MetadataKey() As String
        Get
            Return Me.MetadataKeyField
        End Get
        Set
            If (Object.ReferenceEquals(Me.MetadataKeyField, value) <> true) Then
                Me.MetadataKeyField = value
                Me.RaisePropertyChanged("MetadataKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MetadataKeyPossibleValues() As System.ComponentModel.BindingList(Of MetadataKeyPossibleValue)
        Get
            Return Me.MetadataKeyPossibleValuesField
        End Get
        Set
            If (Object.ReferenceEquals(Me.MetadataKeyPossibleValuesField, value) <> true) Then
                Me.MetadataKeyPossibleValuesField = value
                Me.RaisePropertyChanged("MetadataKeyPossibleValues")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MetadataValue() As String
        Get
            Return Me.MetadataValueField
        End Get
        Set
            ' Holds text for every data type; a number or date, for example, is kept as its string
            ' form and must be converted by the caller according to MetadataValueDataType.
            If (Object.ReferenceEquals(Me.MetadataValueField, value) <> true) Then
                Me.MetadataValueField = value
                Me.RaisePropertyChanged("MetadataValue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MetadataValueDataType() As PollModels.MetadataKeyValuePair.MetadataValueDataTypeEnumeration
        Get
            Return Me.MetadataValueDataTypeField
        End Get
        Set
            If (Me.MetadataValueDataTypeField.Equals(value) <> true) Then
                Me.MetadataValueDataTypeField = value
                Me.RaisePropertyChanged("MetadataValueDataType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MustUseMetadataKeyPossibleValues() As Boolean
        Get
            Return Me.MustUseMetadataKeyPossibleValuesField
        End Get
        Set
            ' Changing this flag only notifies; it does not recheck the current MetadataValue
            ' against MetadataKeyPossibleValues.
            If (Me.MustUseMetadataKeyPossibleValuesField.Equals(value) <> true) Then
                Me.MustUseMetadataKeyPossibleValuesField = value
                Me.RaisePropertyChanged("MustUseMetadataKeyPossibleValues")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' One poll result: its ordinal, the ordinal of its slide, a timestamp, an answer count and a list
''' of response counts. Nothing here ties the length of ResponsesPerAnswer to PollAnswerCount or
''' SlideOrdinal to an entry in a session's Slides.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Poll", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class Poll
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollAnswerCountField As Integer
    
    ''' <summary>
    ''' A Date field defaults to Date.MinValue when never set, which callers may need to treat as no
    ''' timestamp.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollDateTimeField As Date
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollOrdinalField As Integer
    
    ''' <summary>
    ''' An Integer list held by reference; changing a count in place, such as ResponsesPerAnswer(0)
    ''' += 1, raises the list's ListChanged but not Poll.PropertyChanged.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResponsesPerAnswerField As System.ComponentModel.BindingList(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideOrdinalField As Integer
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollAnswerCount() As Integer
        Get
            Return Me.PollAnswerCountField
        End Get
        Set
            If (Me.PollAnswerCountField.Equals(value) <> true) Then
                Me.PollAnswerCountField = value
                Me.RaisePropertyChanged("PollAnswerCount")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollDateTime() As Date
        Get
            Return Me.PollDateTimeField
        End Get
        Set
            ' DateTime.Equals compares ticks only and ignores Kind, so assigning the same instant
            ' with a different Kind, such as a Utc value over an Unspecified one with equal ticks,
            ' counts as no change and the stored Kind stays as before.
            If (Me.PollDateTimeField.Equals(value) <> true) Then
                Me.PollDateTimeField = value
                Me.RaisePropertyChanged("PollDateTime")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollOrdinal() As Integer
        Get
            Return Me.PollOrdinalField
        End Get
        Set
            If (Me.PollOrdinalField.Equals(value) <> true) Then
                Me.PollOrdinalField = value
                Me.RaisePropertyChanged("PollOrdinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ResponsesPerAnswer() As System.ComponentModel.BindingList(Of Integer)
        Get
            Return Me.ResponsesPerAnswerField
        End Get
        Set
            ' A new list with the same counts still notifies, because lists compare by reference,
            ' not by contents.
            If (Object.ReferenceEquals(Me.ResponsesPerAnswerField, value) <> true) Then
                Me.ResponsesPerAnswerField = value
                Me.RaisePropertyChanged("ResponsesPerAnswer")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SlideOrdinal() As Integer
        Get
            Return Me.SlideOrdinalField
        End Get
        Set
            ' No check that this ordinal is within any slide list; zero, the default, is stored
            ' and compared like any other value.
            If (Me.SlideOrdinalField.Equals(value) <> true) Then
                Me.SlideOrdinalField = value
                Me.RaisePropertyChanged("SlideOrdinal")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Same raise pattern as the other contracts: each name string passed in must match its
    ''' property exactly.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
