
''' <summary>
''' Defines the client-side data contracts for two report shapes received from a web service. The
''' first is a per-participant report that holds participant summaries, and each participant summary
''' holds per-question response summaries. The second is a per-answer report that holds poll
''' summaries, and each poll summary holds answer and team score summaries. Each class pairs private
''' backing fields with public DataMember properties, so the DataContractSerializer reads and writes
''' the properties, while binary serialization through SerializableAttribute works on the fields.
''' Every setter stores a new value and raises PropertyChanged only when the value differs, and the
''' BindingList collections report item changes themselves, so the whole tree can be bound to UI
''' controls.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="ParticipantResponseSummaryReport", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class ParticipantResponseSummaryReport
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' NonSerialized keeps this out of binary serialization. The DataContractSerializer fills it
    ''' through the ExtensionData property with any incoming elements that match no DataMember of
    ''' this class.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets a binary stream that lacks this field still deserialize. The field is
    ''' then left Nothing, so readers of ParticipantResponseSummaries must allow for a missing list
    ''' as well as an empty one.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantResponseSummariesField As System.ComponentModel.BindingList(Of ParticipantResponseSummary)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportSubtitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportTitleField As String
    
    ''' <summary>
    ''' This is a value type, an enumeration nested in ReportHeader. When it is never set or absent
    ''' from the data, it holds the enumeration's zero value rather than Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportViewModelIDField As OutcomesModels.ReportHeader.ReportViewModelIDEnumeration
    
    ''' <summary>
    ''' This is not a DataMember itself. The serializer assigns it during deserialization and writes
    ''' its contents back on serialization, so a report that is read and then sent again keeps
    ''' members this contract does not declare. Assigning it raises no change notification.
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
    ''' No Name is given, so the element name on the wire is the property name. Renaming the
    ''' property changes the contract, and data from the service would no longer bind to it.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantResponseSummaries() As System.ComponentModel.BindingList(Of ParticipantResponseSummary)
        Get
            Return Me.ParticipantResponseSummariesField
        End Get
        Set
            ' This compares by reference. Assigning the same list instance raises nothing, while
            ' assigning a different list, even one with identical items, raises PropertyChanged.
            ' Adding or removing items in the current list never reaches this setter, because
            ' BindingList raises its own ListChanged event for that.
            If (Object.ReferenceEquals(Me.ParticipantResponseSummariesField, value) <> true) Then
                Me.ParticipantResponseSummariesField = value
                Me.RaisePropertyChanged("ParticipantResponseSummaries")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportKey() As String
        Get
            Return Me.ReportKeyField
        End Get
        Set
            ' Strings are also compared by reference. Setting ReportKey to a new String with the
            ' same characters as the current one still raises PropertyChanged. Assigning the same
            ' instance, or Nothing over Nothing, raises nothing.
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
            ' The string members get no trimming, length check or Nothing check, so any value,
            ' including Nothing, is stored as given.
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
            ' Value-type members use Equals, so the comparison is by value. Setting the current
            ' enumeration value again raises nothing, and any other value raises one notification
            ' named ReportViewModelID.
            If (Me.ReportViewModelIDField.Equals(value) <> true) Then
                Me.ReportViewModelIDField = value
                Me.RaisePropertyChanged("ReportViewModelID")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Declaring this event makes VB create the hidden PropertyChangedEvent delegate field that
    ''' RaisePropertyChanged reads.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Every setter in the class shares this method. The name passed must match the property name
    ''' exactly, because bindings match on that string.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' The delegate is copied to a local before the test. If a handler is removed on another
        ' thread between the Nothing check and the call, the method still invokes a non-Nothing
        ' delegate.
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        ' With no subscribers the delegate is Nothing and the call is skipped, so setters behave
        ' the same on an instance that nothing is bound to.
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

''' <summary>
''' Holds one participant's entry in ParticipantResponseSummaryReport.ParticipantResponseSummaries:
''' two strings for the participant and a nested list of that participant's per-question results.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="ParticipantResponseSummary", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class ParticipantResponseSummary
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantDescriptorField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantKeyField As String
    
    ''' <summary>
    ''' This is the third level of the participant report. Like the other lists, it stays Nothing
    ''' until it is assigned or deserialized.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantQuestionResponseSummariesField As System.ComponentModel.BindingList(Of ParticipantQuestionResponseSummary)
    
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantDescriptor() As String
        Get
            Return Me.ParticipantDescriptorField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ParticipantDescriptorField, value) <> true) Then
                Me.ParticipantDescriptorField = value
                Me.RaisePropertyChanged("ParticipantDescriptor")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantKey() As String
        Get
            Return Me.ParticipantKeyField
        End Get
        Set
            ' ParticipantKey and ParticipantDescriptor are independent. The setter enforces no
            ' link between them and no format for either.
            If (Object.ReferenceEquals(Me.ParticipantKeyField, value) <> true) Then
                Me.ParticipantKeyField = value
                Me.RaisePropertyChanged("ParticipantKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantQuestionResponseSummaries() As System.ComponentModel.BindingList(Of ParticipantQuestionResponseSummary)
        Get
            Return Me.ParticipantQuestionResponseSummariesField
        End Get
        Set
            ' The items implement INotifyPropertyChanged, so BindingList turns a property change
            ' on one item into a ListChanged ItemChanged event on this list. It does not become
            ' PropertyChanged on this object.
            If (Object.ReferenceEquals(Me.ParticipantQuestionResponseSummariesField, value) <> true) Then
                Me.ParticipantQuestionResponseSummariesField = value
                Me.RaisePropertyChanged("ParticipantQuestionResponseSummaries")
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
''' Holds one participant's result on one poll, as an item of
''' ParticipantResponseSummary.ParticipantQuestionResponseSummaries. It combines the response's
''' flags, label, descriptor, ordinal and points with the poll's descriptor and ordinal.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="ParticipantQuestionResponseSummary", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class ParticipantQuestionResponseSummary
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Booleans default to False. A summary whose data omits IsResponseCorrect therefore reads as
    ''' not correct, with no separate unknown state.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsResponseCorrectField As Boolean
    
    ''' <summary>
    ''' IsResponseRecorded is stored apart from IsResponseCorrect, and nothing here ties the two.
    ''' IsResponseCorrect can be True while IsResponseRecorded is False.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsResponseRecordedField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantResponseDescriptorField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantResponseLabelField As String
    
    ''' <summary>
    ''' Integer members default to 0 when absent, which cannot be told apart from an explicit 0 sent
    ''' by the service.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantResponseOrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PointsForResponseField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollDescriptorField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollOrdinalField As Integer
    
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsResponseCorrect() As Boolean
        Get
            Return Me.IsResponseCorrectField
        End Get
        Set
            ' Example: changing IsResponseCorrect from False to True raises one PropertyChanged
            ' for IsResponseCorrect, and setting True again raises none.
            If (Me.IsResponseCorrectField.Equals(value) <> true) Then
                Me.IsResponseCorrectField = value
                Me.RaisePropertyChanged("IsResponseCorrect")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsResponseRecorded() As Boolean
        Get
            Return Me.IsResponseRecordedField
        End Get
        Set
            If (Me.IsResponseRecordedField.Equals(value) <> true) Then
                Me.IsResponseRecordedField = value
                Me.RaisePropertyChanged("IsResponseRecorded")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantResponseDescriptor() As String
        Get
            Return Me.ParticipantResponseDescriptorField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ParticipantResponseDescriptorField, value) <> true) Then
                Me.ParticipantResponseDescriptorField = value
                Me.RaisePropertyChanged("ParticipantResponseDescriptor")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantResponseLabel() As String
        Get
            Return Me.ParticipantResponseLabelField
        End Get
        Set
            ' ParticipantResponseLabel and ParticipantResponseDescriptor are separate strings.
            ' Setting one never updates or notifies for the other.
            If (Object.ReferenceEquals(Me.ParticipantResponseLabelField, value) <> true) Then
                Me.ParticipantResponseLabelField = value
                Me.RaisePropertyChanged("ParticipantResponseLabel")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantResponseOrdinal() As Integer
        Get
            Return Me.ParticipantResponseOrdinalField
        End Get
        Set
            If (Me.ParticipantResponseOrdinalField.Equals(value) <> true) Then
                Me.ParticipantResponseOrdinalField = value
                Me.RaisePropertyChanged("ParticipantResponseOrdinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PointsForResponse() As Integer
        Get
            Return Me.PointsForResponseField
        End Get
        Set
            ' Any Integer is accepted, including negatives and zero. No range check happens here,
            ' so points totals computed elsewhere see exactly what was sent.
            If (Me.PointsForResponseField.Equals(value) <> true) Then
                Me.PointsForResponseField = value
                Me.RaisePropertyChanged("PointsForResponse")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollDescriptor() As String
        Get
            Return Me.PollDescriptorField
        End Get
        Set
            If (Object.ReferenceEquals(Me.PollDescriptorField, value) <> true) Then
                Me.PollDescriptorField = value
                Me.RaisePropertyChanged("PollDescriptor")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollOrdinal() As Integer
        Get
            Return Me.PollOrdinalField
        End Get
        Set
            ' This PollOrdinal and PollResponseSummary.PollOrdinal are separate fields on separate
            ' types. Nothing in these classes keeps them in step.
            If (Me.PollOrdinalField.Equals(value) <> true) Then
                Me.PollOrdinalField = value
                Me.RaisePropertyChanged("PollOrdinal")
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
''' This second report shape is built from poll summaries instead of participant summaries. It
''' repeats ReportKey, ReportTitle, ReportSubtitle and ReportViewModelID from
''' ParticipantResponseSummaryReport without a shared base type, so code that handles both reports
''' must address each type on its own.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="ResponsesPerAnswerReport", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class ResponsesPerAnswerReport
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField again means a binary stream without this field leaves the list Nothing.
    ''' Callers should test for Nothing before enumerating PollResponseSummaries.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollResponseSummariesField As System.ComponentModel.BindingList(Of PollResponseSummary)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportSubtitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportTitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportViewModelIDField As OutcomesModels.ReportHeader.ReportViewModelIDEnumeration
    
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollResponseSummaries() As System.ComponentModel.BindingList(Of PollResponseSummary)
        Get
            Return Me.PollResponseSummariesField
        End Get
        Set
            ' Only replacing the whole list raises PropertyChanged. Editing the list in place is
            ' reported by BindingList.ListChanged, so a binding that listens only to this object's
            ' PropertyChanged misses in-place edits.
            If (Object.ReferenceEquals(Me.PollResponseSummariesField, value) <> true) Then
                Me.PollResponseSummariesField = value
                Me.RaisePropertyChanged("PollResponseSummaries")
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
            ' Example: if the current value is the enumeration's zero member, assigning that same
            ' member raises nothing, and assigning any other member raises ReportViewModelID once.
            If (Me.ReportViewModelIDField.Equals(value) <> true) Then
                Me.ReportViewModelIDField = value
                Me.RaisePropertyChanged("ReportViewModelID")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' This uses the same local copy of the delegate as the other classes, for the same reason:
        ' a concurrent unsubscribe cannot leave a Nothing delegate to call.
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

''' <summary>
''' Holds one poll within ResponsesPerAnswerReport.PollResponseSummaries, joining question text and
''' image references with two nested lists. Their item types, AnswerResponseSummary and
''' TeamScoreSummary, are used here but declared outside these classes.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="PollResponseSummary", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class PollResponseSummary
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerResponseSummariesField As System.ComponentModel.BindingList(Of AnswerResponseSummary)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollOrdinalField As Integer
    
    ''' <summary>
    ''' QuestionImageFilePath and SlideImageURL are plain strings. No path or URL validation takes
    ''' place on assignment, so Nothing or malformed text is stored unchanged.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private QuestionImageFilePathField As String
    
    ''' <summary>
    ''' PollOrdinal and QuestionOrdinal are separate integers. Nothing here sorts
    ''' AnswerResponseSummaries or TeamScoreSummaries by them, so list order is whatever the sender
    ''' or caller produced.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private QuestionOrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private QuestionTextField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideImageURLField As String
    
    ''' <summary>
    ''' This is a second, independent collection on the same poll. Replacing it raises
    ''' PropertyChanged for TeamScoreSummaries alone and leaves AnswerResponseSummaries untouched.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TeamScoreSummariesField As System.ComponentModel.BindingList(Of TeamScoreSummary)
    
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerResponseSummaries() As System.ComponentModel.BindingList(Of AnswerResponseSummary)
        Get
            Return Me.AnswerResponseSummariesField
        End Get
        Set
            ' A list can be shared between two PollResponseSummary instances by assigning the same
            ' reference to both. Edits then appear through both owners, since the setter keeps the
            ' reference without copying it.
            If (Object.ReferenceEquals(Me.AnswerResponseSummariesField, value) <> true) Then
                Me.AnswerResponseSummariesField = value
                Me.RaisePropertyChanged("AnswerResponseSummaries")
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
    Public Property QuestionOrdinal() As Integer
        Get
            Return Me.QuestionOrdinalField
        End Get
        Set
            ' Example: with QuestionOrdinal at 2, assigning 2 raises nothing, and assigning 3
            ' stores 3 and raises one PropertyChanged for QuestionOrdinal.
            If (Me.QuestionOrdinalField.Equals(value) <> true) Then
                Me.QuestionOrdinalField = value
                Me.RaisePropertyChanged("QuestionOrdinal")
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
            ' The comparison is by reference, so reassigning a freshly built string with the same
            ' URL text still raises a SlideImageURL notification.
            If (Object.ReferenceEquals(Me.SlideImageURLField, value) <> true) Then
                Me.SlideImageURLField = value
                Me.RaisePropertyChanged("SlideImageURL")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TeamScoreSummaries() As System.ComponentModel.BindingList(Of TeamScoreSummary)
        Get
            Return Me.TeamScoreSummariesField
        End Get
        Set
            ' When TeamScoreSummary items implement INotifyPropertyChanged, BindingList turns
            ' their changes into ListChanged events on this list rather than into PropertyChanged
            ' on this poll summary.
            If (Object.ReferenceEquals(Me.TeamScoreSummariesField, value) <> true) Then
                Me.TeamScoreSummariesField = value
                Me.RaisePropertyChanged("TeamScoreSummaries")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Each class declares its own PropertyChanged event and RaisePropertyChanged method, so
    ''' subscribing to a report does not deliver notifications from the nested summaries.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' The copy-then-test pattern is repeated in every class. A subscriber that unsubscribes
        ' while a notification is in flight still receives that one call.
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
