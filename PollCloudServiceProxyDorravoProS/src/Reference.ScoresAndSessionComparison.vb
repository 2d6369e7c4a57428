' Carries report results as data contracts between a client and a remote service. The five classes
' are per-answer response tallies, per-team scores, a slide-group report that nests groups of
' response summaries, and a session comparison report holding a list of comparisons. Each class
' pairs private backing fields with public properties marked as data members, so the
' DataContractSerializer reads and writes those properties under the contract name and namespace
' in the class attribute. Every setter compares the incoming value with the stored one, and only
' on a change stores it and raises PropertyChanged through the class's own RaisePropertyChanged,
' so bound views can refresh. Nothing here validates or computes values: callers fill in every
' field, including display strings, and the serializer restores them on receipt.
Option Strict On
Option Explicit On



''' <summary>
''' Holds per-answer values: a correct flag, a label, a text, an ordinal, points, a weight and a
''' response count. The Name and Namespace in the DataContract attribute must match the service's
''' contract exactly, or the serializer will not map the incoming element to this type.
''' DebuggerStepThrough makes the debugger step over these accessors instead of into them.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="AnswerResponseSummary", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole")>  _
Public Class AnswerResponseSummary
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Backs ExtensionData. When the serializer meets members this contract does not declare, it
    ''' keeps them here and writes them back on re-serialization, so a round trip does not drop data
    ''' this class has no property for. NonSerialized keeps it out of field-based serialization of
    ''' the Serializable type.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField tells field-based serializers that a stream lacking this field is still valid,
    ''' and the field is then left at its default of False, 0 or Nothing. The same holds for every
    ''' field below that is marked this way.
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
    
    '''<summary>
    '''Gets or sets the extension data
    '''</summary>
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            ' The serializer assigns this when it reads unknown members. It is stored without a
            ' change check and without raising PropertyChanged, so bindings never see it change.
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerIsCorrect() As Boolean
        Get
            Return Me.AnswerIsCorrectField
        End Get
        Set
            ' Boolean.Equals compares by value, so assigning the value already held does nothing.
            ' For example, setting True on a field that is already True returns silently, while
            ' changing False to True stores the value and notifies listeners.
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
            ' Strings are compared by reference, not by content. Assigning the same instance is
            ' ignored, but a separately built string with equal text still stores and raises
            ' PropertyChanged. Nothing compared with Nothing is equal, so assigning Nothing to a
            ' label that is already Nothing is silent.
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
            ' Integers are compared by value. Zero is also what a new or
            ' deserialized-without-this-field instance holds, so setting 0 on such an object
            ' raises no event.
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
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ResponseCount() As Integer
        Get
            Return Me.ResponseCountField
        End Get
        Set
            ' Any Integer is accepted, negatives included; there is no range check before storing.
            If (Me.ResponseCountField.Equals(value) <> true) Then
                Me.ResponseCountField = value
                Me.RaisePropertyChanged("ResponseCount")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Bound views subscribe here. VB keeps the handlers in a hidden field named
    ''' PropertyChangedEvent, which RaisePropertyChanged below reads.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Every setter in this class calls this and passes its property name as a literal string.
    ''' Renaming a property without updating that string makes listeners refresh a binding under the
    ''' old name instead.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' Copying the handler into a local first matters if another thread removes the last
        ' handler between the test and the call. The local copy is then still non-null, so the
        ' invoke does not throw NullReferenceException.
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        ' With no subscribers the setter has still stored its value; only the notification is
        ' skipped.
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

''' <summary>
''' Holds one team's ordinal, its name, a decimal-place count and two scores, each kept twice: once
''' as a Double and once as a preformatted string. No code in this class derives the strings from
''' the numbers or applies the count. Whoever sets a score must also set its display string, or the
''' two will disagree.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="TeamScoreSummary", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole")>  _
Public Class TeamScoreSummary
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Only carried as data; nothing here rounds TeamSlideScore or TeamTotalScore with it. For
    ''' example, a score of 2.345 with this set to 1 still serializes as 2.345, and the display
    ''' shows 2.3 only if the sender writes that into the display field itself.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private NumberOfDecimalPlacesToDisplayField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TeamNameField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TeamOrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TeamSlideScoreField As Double
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TeamSlideScoreToDisplayField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TeamTotalScoreField As Double
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TeamTotalScoreToDisplayField As String
    
    '''<summary>
    '''Gets or sets the extension data
    '''</summary>
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property NumberOfDecimalPlacesToDisplay() As Integer
        Get
            Return Me.NumberOfDecimalPlacesToDisplayField
        End Get
        Set
            If (Me.NumberOfDecimalPlacesToDisplayField.Equals(value) <> true) Then
                Me.NumberOfDecimalPlacesToDisplayField = value
                Me.RaisePropertyChanged("NumberOfDecimalPlacesToDisplay")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TeamName() As String
        Get
            Return Me.TeamNameField
        End Get
        Set
            If (Object.ReferenceEquals(Me.TeamNameField, value) <> true) Then
                Me.TeamNameField = value
                Me.RaisePropertyChanged("TeamName")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TeamOrdinal() As Integer
        Get
            Return Me.TeamOrdinalField
        End Get
        Set
            If (Me.TeamOrdinalField.Equals(value) <> true) Then
                Me.TeamOrdinalField = value
                Me.RaisePropertyChanged("TeamOrdinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TeamSlideScore() As Double
        Get
            Return Me.TeamSlideScoreField
        End Get
        Set
            ' Double.Equals treats NaN as equal to NaN, so a second NaN raises no event. It also
            ' treats 0.0 and -0.0 as equal, so switching the sign of zero is neither stored nor
            ' announced.
            If (Me.TeamSlideScoreField.Equals(value) <> true) Then
                Me.TeamSlideScoreField = value
                Me.RaisePropertyChanged("TeamSlideScore")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TeamSlideScoreToDisplay() As String
        Get
            Return Me.TeamSlideScoreToDisplayField
        End Get
        Set
            ' Changing TeamSlideScore does not touch this string. For example, moving the score
            ' from 4.0 to 5.5 leaves the display at its old text until this setter is called too.
            If (Object.ReferenceEquals(Me.TeamSlideScoreToDisplayField, value) <> true) Then
                Me.TeamSlideScoreToDisplayField = value
                Me.RaisePropertyChanged("TeamSlideScoreToDisplay")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TeamTotalScore() As Double
        Get
            Return Me.TeamTotalScoreField
        End Get
        Set
            If (Me.TeamTotalScoreField.Equals(value) <> true) Then
                Me.TeamTotalScoreField = value
                Me.RaisePropertyChanged("TeamTotalScore")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TeamTotalScoreToDisplay() As String
        Get
            Return Me.TeamTotalScoreToDisplayField
        End Get
        Set
            If (Object.ReferenceEquals(Me.TeamTotalScoreToDisplayField, value) <> true) Then
                Me.TeamTotalScoreToDisplayField = value
                Me.RaisePropertyChanged("TeamTotalScoreToDisplay")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

''' <summary>
''' A report whose body is a list of labelled groups, each group holding its own list of
''' PollResponseSummary items. It also carries a key, title, subtitle and a view-model identifier
''' from the ReportHeader enumeration. Consumers reach an individual summary by walking
''' PollResponseSummaryGroups, then each group's PollResponseSummaries.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="WeightedCorrectPerSlideBySlideGroupReport", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole")>  _
Public Class WeightedCorrectPerSlideBySlideGroupReport
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' BindingList raises its own ListChanged events for adds, removes and resets, separate from
    ''' this class's PropertyChanged, which fires only when the whole list is replaced. The field
    ''' stays Nothing after deserialization if the sender omitted it, so check it before iterating.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollResponseSummaryGroupsField As System.ComponentModel.BindingList(Of PollResponseSummaryGroup)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportSubtitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportTitleField As String
    
    ''' <summary>
    ''' An enumeration is a value type, so a sender that omits it leaves the field at the
    ''' enumeration's zero value rather than Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportViewModelIDField As OutcomesModels.ReportHeader.ReportViewModelIDEnumeration
    
    '''<summary>
    '''Gets or sets the extension data
    '''</summary>
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollResponseSummaryGroups() As System.ComponentModel.BindingList(Of PollResponseSummaryGroup)
        Get
            Return Me.PollResponseSummaryGroupsField
        End Get
        Set
            ' Because of the reference test, adding or removing groups in the current list never
            ' raises PropertyChanged here; only assigning a different list instance does. A
            ' listener bound to this property sees in-place edits only through the list's own
            ' events.
            If (Object.ReferenceEquals(Me.PollResponseSummaryGroupsField, value) <> true) Then
                Me.PollResponseSummaryGroupsField = value
                Me.RaisePropertyChanged("PollResponseSummaryGroups")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportKey() As String
        Get
            Return Me.ReportKeyField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ReportKeyField, value) <> true) Then
                Me.ReportKeyField = value
                Me.RaisePropertyChanged("ReportKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportSubtitle() As String
        Get
            Return Me.ReportSubtitleField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ReportSubtitleField, value) <> true) Then
                Me.ReportSubtitleField = value
                Me.RaisePropertyChanged("ReportSubtitle")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportTitle() As String
        Get
            Return Me.ReportTitleField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ReportTitleField, value) <> true) Then
                Me.ReportTitleField = value
                Me.RaisePropertyChanged("ReportTitle")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportViewModelID() As OutcomesModels.ReportHeader.ReportViewModelIDEnumeration
        Get
            Return Me.ReportViewModelIDField
        End Get
        Set
            ' Equals on an enumeration compares the underlying value, so reassigning the member
            ' already held is silent.
            If (Me.ReportViewModelIDField.Equals(value) <> true) Then
                Me.ReportViewModelIDField = value
                Me.RaisePropertyChanged("ReportViewModelID")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

''' <summary>
''' One labelled group of PollResponseSummary items inside a
''' WeightedCorrectPerSlideBySlideGroupReport. The parent holds the reference to the group, and the
''' group keeps none back to the parent.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="PollResponseSummaryGroup", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole")>  _
Public Class PollResponseSummaryGroup
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LabelField As String
    
    ''' <summary>
    ''' No constructor initializes this field, so it is Nothing until it is set or filled by
    ''' deserialization.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollResponseSummariesField As System.ComponentModel.BindingList(Of PollResponseSummary)
    
    '''<summary>
    '''Gets or sets the extension data
    '''</summary>
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Label() As String
        Get
            Return Me.LabelField
        End Get
        Set
            If (Object.ReferenceEquals(Me.LabelField, value) <> true) Then
                Me.LabelField = value
                Me.RaisePropertyChanged("Label")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollResponseSummaries() As System.ComponentModel.BindingList(Of PollResponseSummary)
        Get
            Return Me.PollResponseSummariesField
        End Get
        Set
            ' Replacing the list notifies listeners of this group only. The parent report raises
            ' nothing when a nested group's list changes, so a view bound at report level must
            ' subscribe to each group to follow such changes.
            If (Object.ReferenceEquals(Me.PollResponseSummariesField, value) <> true) Then
                Me.PollResponseSummariesField = value
                Me.RaisePropertyChanged("PollResponseSummaries")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

''' <summary>
''' A report carrying a list of Comparison items with a key, title, subtitle, descriptor, note and
''' view-model identifier. The serializer matches on the contract Name in the attribute, not on the
''' class name. Renaming the class therefore leaves the wire format alone, while changing the
''' attribute breaks exchange with the service.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="SessionComparisonReport", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole")>  _
Public Class SessionComparisonReport
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Stored as a BindingList so bound grids see adds and removes through ListChanged. After
    ''' deserialization an empty list and Nothing are different states: Nothing means the member was
    ''' absent or null on the wire.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ComparisonsField As System.ComponentModel.BindingList(Of Comparison)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportDescriptorField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportNoteField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportSubtitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportTitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportViewModelIDField As OutcomesModels.ReportHeader.ReportViewModelIDEnumeration
    
    '''<summary>
    '''Gets or sets the extension data
    '''</summary>
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Comparisons() As System.ComponentModel.BindingList(Of Comparison)
        Get
            Return Me.ComparisonsField
        End Get
        Set
            ' As with the other list properties, only a new list instance raises PropertyChanged;
            ' editing the existing Comparisons list in place does not.
            If (Object.ReferenceEquals(Me.ComparisonsField, value) <> true) Then
                Me.ComparisonsField = value
                Me.RaisePropertyChanged("Comparisons")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportDescriptor() As String
        Get
            Return Me.ReportDescriptorField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ReportDescriptorField, value) <> true) Then
                Me.ReportDescriptorField = value
                Me.RaisePropertyChanged("ReportDescriptor")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportKey() As String
        Get
            Return Me.ReportKeyField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ReportKeyField, value) <> true) Then
                Me.ReportKeyField = value
                Me.RaisePropertyChanged("ReportKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportNote() As String
        Get
            Return Me.ReportNoteField
        End Get
        Set
            ' Free text carried as is; an empty string and Nothing are distinct here, and moving
            ' between them counts as a change.
            If (Object.ReferenceEquals(Me.ReportNoteField, value) <> true) Then
                Me.ReportNoteField = value
                Me.RaisePropertyChanged("ReportNote")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportSubtitle() As String
        Get
            Return Me.ReportSubtitleField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ReportSubtitleField, value) <> true) Then
                Me.ReportSubtitleField = value
                Me.RaisePropertyChanged("ReportSubtitle")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportTitle() As String
        Get
            Return Me.ReportTitleField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ReportTitleField, value) <> true) Then
                Me.ReportTitleField = value
                Me.RaisePropertyChanged("ReportTitle")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportViewModelID() As OutcomesModels.ReportHeader.ReportViewModelIDEnumeration
        Get
            Return Me.ReportViewModelIDField
        End Get
        Set
            ' Compared by underlying value, like the other report's identifier, so only a
            ' different member triggers notification.
            If (Me.ReportViewModelIDField.Equals(value) <> true) Then
                Me.ReportViewModelIDField = value
                Me.RaisePropertyChanged("ReportViewModelID")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Each class declares its own event and raiser rather than sharing a base class, so any change
    ''' to notification behaviour has to be repeated in all five classes.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' Same local-copy step as in the other classes, so a handler removed concurrently on
        ' another thread cannot cause a null invoke.
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
