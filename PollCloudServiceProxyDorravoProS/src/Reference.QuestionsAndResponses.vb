' Defines the data contracts that carry poll questions, answers, keypad responses, text messages
' and session comparison report definitions between this client and the cloud service. Every class
' follows the same pattern: private backing fields, public properties marked as data members, a
' change-checking setter that raises PropertyChanged, and an ExtensionData slot that keeps unknown
' members intact across a read-modify-write round trip. Question holds a BindingList of Answer,
' and SessionComparisonReportDefinition holds a BindingList of ComparisonPointDefinition, so these
' objects can be bound directly to UI lists. No constructors exist, so fields start at their type
' defaults, and deserialization leaves any member missing from the message at that default.
Option Strict On
Option Explicit On



''' <summary>
''' The DataContract name and namespace must match the service's contract for the serializer to map
''' elements onto this class. Serializable also lets formatter-based serializers handle it, and for
''' those the NonSerialized and OptionalField markers on the fields below apply.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Question", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class Question
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Kept out of formatter-based serialization; the DataContractSerializer reaches this data
    ''' through the ExtensionData property instead.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets formatter deserialization accept a stream without this field instead of
    ''' throwing. Both that path and a WCF message without an Answers element leave the list
    ''' Nothing, so callers must check before iterating.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswersField As System.ComponentModel.BindingList(Of Answer)
    
    ''' <summary>
    ''' Starts as Nothing until assigned or deserialized, so readers must allow for a missing
    ''' question text.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private QuestionTextField As String
    
    ''' <summary>
    ''' Browsable(False) hides this property from property grids and designers. Unlike the data
    ''' members, its setter raises no PropertyChanged, so bound views never see it change.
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
    
    ''' <summary>
    ''' Replacing the whole list raises PropertyChanged("Answers"). Adding or removing items inside
    ''' the existing BindingList raises that list's own ListChanged event instead, so a view must
    ''' listen to both to stay current.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Answers() As System.ComponentModel.BindingList(Of Answer)
        Get
            Return Me.AnswersField
        End Get
        Set
            ' Uses reference identity, not content. Assigning the same list instance again raises
            ' nothing. Assigning a different list with identical answers still raises the event.
            ' Nothing-to-Nothing counts as unchanged.
            If (Object.ReferenceEquals(Me.AnswersField, value) <> true) Then
                Me.AnswersField = value
                Me.RaisePropertyChanged("Answers")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property QuestionText() As String
        Get
            Return Me.QuestionTextField
        End Get
        Set
            ' For strings, identity is stricter than text equality. If QuestionText holds "Yes"
            ' and a separately built "Yes" is assigned, ReferenceEquals returns False, so the
            ' field is replaced and the event fires even though the text did not change.
            If (Object.ReferenceEquals(Me.QuestionTextField, value) <> true) Then
                Me.QuestionTextField = value
                Me.RaisePropertyChanged("QuestionText")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Raised by every data-member setter below, but only after the backing field already holds the
    ''' new value, so handlers reading the property see the update.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Protected, so a subclass can announce changes it makes through other paths. A Nothing or
    ''' empty name is passed through unchanged.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' Copies the delegate to a local first. If another thread unsubscribes the last handler
        ' between the Nothing check and the call, the local copy still holds the delegate, so no
        ' null invocation can occur.
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            ' Handlers run synchronously on the thread of the setter. An exception from a handler
            ' propagates out of the property setter after the field has already been changed.
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

'''<summary>
'''Quando si usano le classi generate in un servizio DataContract (ad esempio, WCF), ciò indica che verranno serializzate per lo scambio di oggetti con client e server WCF.
'''</summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Answer", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class Answer
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Answer carries one choice's text, order, group, correctness flag and scoring numbers. It has
    ''' the same extension-data slot, Nothing-safe event raising and change-checking setters as
    ''' Question.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Absent from a message, this stays 0, so 0 cannot be told apart from an unset group.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerGroupIDField As Integer
    
    ''' <summary>
    ''' Defaults to False when the member is missing from the message.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerIsCorrectField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerOrdinalField As Integer
    
    ''' <summary>
    ''' No range check is applied here. Negative or zero points are stored as given.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerPointsField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerTextField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerWeightField As Integer
    
    ''' <summary>
    ''' The enumeration is declared in PollModels.Answer. If the member is absent, the field holds
    ''' the enumeration's zero value.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private OrdinalLabelTypeField As PollModels.Answer.OrdinalLabelTypeEnumeration
    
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
    Public Property AnswerGroupID() As Integer
        Get
            Return Me.AnswerGroupIDField
        End Get
        Set
            ' Integer.Equals compares values. For example, with AnswerGroupID at 3, assigning 3
            ' raises nothing, while assigning 4 stores 4 and raises "AnswerGroupID".
            If (Me.AnswerGroupIDField.Equals(value) <> true) Then
                Me.AnswerGroupIDField = value
                Me.RaisePropertyChanged("AnswerGroupID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerIsCorrect() As Boolean
        Get
            Return Me.AnswerIsCorrectField
        End Get
        Set
            ' Boolean comparison by value, so only a real flip between True and False notifies
            ' listeners.
            If (Me.AnswerIsCorrectField.Equals(value) <> true) Then
                Me.AnswerIsCorrectField = value
                Me.RaisePropertyChanged("AnswerIsCorrect")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerOrdinal() As Integer
        Get
            Return Me.AnswerOrdinalField
        End Get
        Set
            ' AnswerOrdinal is stored as given. Nothing here enforces uniqueness or a contiguous
            ' sequence among the Answers of one Question.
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
            ' Changing AnswerPoints from 5 to 7 stores 7 and notifies. Setting 5 again is ignored.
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
            ' Identity-based, like QuestionText, so a fresh but equal string still notifies
            ' listeners.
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
            ' AnswerWeight is kept separately from AnswerPoints, and neither setter reads or
            ' updates the other.
            If (Me.AnswerWeightField.Equals(value) <> true) Then
                Me.AnswerWeightField = value
                Me.RaisePropertyChanged("AnswerWeight")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property OrdinalLabelType() As PollModels.Answer.OrdinalLabelTypeEnumeration
        Get
            Return Me.OrdinalLabelTypeField
        End Get
        Set
            ' Enum Equals compares type and underlying value, so re-assigning the current member
            ' raises nothing.
            If (Me.OrdinalLabelTypeField.Equals(value) <> true) Then
                Me.OrdinalLabelTypeField = value
                Me.RaisePropertyChanged("OrdinalLabelType")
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

'''<summary>
'''Quando si usano le classi generate in un servizio DataContract (ad esempio, WCF), ciò indica che verranno serializzate per lo scambio di oggetti con client e server WCF.
'''</summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Response", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class Response
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Response records one keypad submission: which keypad, which participant key, when, and which
    ''' answer ordinal was chosen. Nothing here ties SelectedAnswerOrdinal to a specific Answer; any
    ''' match is up to the calling code.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Defaults to 0 when missing, as with every Integer member here.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private KeypadIDField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantKeyField As String
    
    ''' <summary>
    ''' An absent member leaves Date.MinValue, which a caller can test to detect an unset time.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private RecordedDateTimeField As Date
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SelectedAnswerOrdinalField As Integer
    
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
    Public Property KeypadID() As Integer
        Get
            Return Me.KeypadIDField
        End Get
        Set
            ' Value comparison; assigning the current KeypadID does not raise the event.
            If (Me.KeypadIDField.Equals(value) <> true) Then
                Me.KeypadIDField = value
                Me.RaisePropertyChanged("KeypadID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantKey() As String
        Get
            Return Me.ParticipantKeyField
        End Get
        Set
            ' Reference comparison, so a new string instance with the same participant key still
            ' notifies listeners.
            If (Object.ReferenceEquals(Me.ParticipantKeyField, value) <> true) Then
                Me.ParticipantKeyField = value
                Me.RaisePropertyChanged("ParticipantKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property RecordedDateTime() As Date
        Get
            Return Me.RecordedDateTimeField
        End Get
        Set
            ' DateTime.Equals compares only Ticks and ignores Kind. A value with the same ticks
            ' but a different Kind counts as unchanged, so the stored Kind stays as it was and no
            ' event fires.
            If (Me.RecordedDateTimeField.Equals(value) <> true) Then
                Me.RecordedDateTimeField = value
                Me.RaisePropertyChanged("RecordedDateTime")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SelectedAnswerOrdinal() As Integer
        Get
            Return Me.SelectedAnswerOrdinalField
        End Get
        Set
            ' Any integer is accepted. An out-of-range ordinal is stored without complaint.
            If (Me.SelectedAnswerOrdinalField.Equals(value) <> true) Then
                Me.SelectedAnswerOrdinalField = value
                Me.RaisePropertyChanged("SelectedAnswerOrdinal")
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

'''<summary>
'''Quando si usano le classi generate in un servizio DataContract (ad esempio, WCF), ciò indica che verranno serializzate per lo scambio di oggetti con client e server WCF.
'''</summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="TextMessage", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class TextMessage
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' TextMessage carries free text from a keypad or participant, plus a display flag and its own
    ''' key. It mirrors Response in its KeypadID, ParticipantKey and RecordedDateTime members.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Defaults to False, so a message deserialized without this member counts as not available for
    ''' display.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsAvailableForDisplayField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private KeypadIDField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private RecordedDateTimeField As Date
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TextField As String
    
    ''' <summary>
    ''' Stays Nothing until assigned or deserialized.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TextMessageKeyField As String
    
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
    Public Property IsAvailableForDisplay() As Boolean
        Get
            Return Me.IsAvailableForDisplayField
        End Get
        Set
            ' Notifies only on an actual True/False change, which suits binding this flag to a
            ' visibility toggle.
            If (Me.IsAvailableForDisplayField.Equals(value) <> true) Then
                Me.IsAvailableForDisplayField = value
                Me.RaisePropertyChanged("IsAvailableForDisplay")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property KeypadID() As Integer
        Get
            Return Me.KeypadIDField
        End Get
        Set
            ' Same value-based check as Response.KeypadID.
            If (Me.KeypadIDField.Equals(value) <> true) Then
                Me.KeypadIDField = value
                Me.RaisePropertyChanged("KeypadID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ParticipantKey() As String
        Get
            Return Me.ParticipantKeyField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ParticipantKeyField, value) <> true) Then
                Me.ParticipantKeyField = value
                Me.RaisePropertyChanged("ParticipantKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property RecordedDateTime() As Date
        Get
            Return Me.RecordedDateTimeField
        End Get
        Set
            ' As with Response, matching Ticks with a different Kind is treated as no change.
            If (Me.RecordedDateTimeField.Equals(value) <> true) Then
                Me.RecordedDateTimeField = value
                Me.RaisePropertyChanged("RecordedDateTime")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Text() As String
        Get
            Return Me.TextField
        End Get
        Set
            ' Text may be Nothing or empty. An equal string held in a different instance still
            ' raises "Text".
            If (Object.ReferenceEquals(Me.TextField, value) <> true) Then
                Me.TextField = value
                Me.RaisePropertyChanged("Text")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TextMessageKey() As String
        Get
            Return Me.TextMessageKeyField
        End Get
        Set
            ' Reference-compared like the other string keys.
            If (Object.ReferenceEquals(Me.TextMessageKeyField, value) <> true) Then
                Me.TextMessageKeyField = value
                Me.RaisePropertyChanged("TextMessageKey")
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

'''<summary>
'''Quando si usano le classi generate in un servizio DataContract (ad esempio, WCF), ciò indica che verranno serializzate per lo scambio di oggetti con client e server WCF.
'''</summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="SessionComparisonReportDefinition", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class SessionComparisonReportDefinition
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' SessionComparisonReportDefinition describes a report that compares several sessions. It
    ''' holds a title block, a template session key, a total-point flag, and a list of comparison
    ''' points, each naming a session and its label.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Stays Nothing when the member is absent, so code building the report must handle a missing
    ''' list as well as an empty one.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ComparisonPointDefinitionsField As System.ComponentModel.BindingList(Of ComparisonPointDefinition)
    
    ''' <summary>
    ''' Defaults to False when the member is missing from the message.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IncludeTotalComparisonPointField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportDescriptorField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportNoteField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportSubtitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportTitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TemplateSessionKeyField As String
    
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
    Public Property ComparisonPointDefinitions() As System.ComponentModel.BindingList(Of ComparisonPointDefinition)
        Get
            Return Me.ComparisonPointDefinitionsField
        End Get
        Set
            ' Swapping in a new list raises "ComparisonPointDefinitions". Edits within the current
            ' list surface through BindingList.ListChanged instead.
            If (Object.ReferenceEquals(Me.ComparisonPointDefinitionsField, value) <> true) Then
                Me.ComparisonPointDefinitionsField = value
                Me.RaisePropertyChanged("ComparisonPointDefinitions")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IncludeTotalComparisonPoint() As Boolean
        Get
            Return Me.IncludeTotalComparisonPointField
        End Get
        Set
            ' Value check; assigning the same Boolean again is ignored.
            If (Me.IncludeTotalComparisonPointField.Equals(value) <> true) Then
                Me.IncludeTotalComparisonPointField = value
                Me.RaisePropertyChanged("IncludeTotalComparisonPoint")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportDescriptor() As String
        Get
            Return Me.ReportDescriptorField
        End Get
        Set
            ' Reference comparison, as for every string member in these classes.
            If (Object.ReferenceEquals(Me.ReportDescriptorField, value) <> true) Then
                Me.ReportDescriptorField = value
                Me.RaisePropertyChanged("ReportDescriptor")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportNote() As String
        Get
            Return Me.ReportNoteField
        End Get
        Set
            ' ReportNote may stay Nothing. No default text is supplied here.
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
            ' Same identity check as the other report text members.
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
            ' An equal title supplied as a new string instance still raises "ReportTitle".
            If (Object.ReferenceEquals(Me.ReportTitleField, value) <> true) Then
                Me.ReportTitleField = value
                Me.RaisePropertyChanged("ReportTitle")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TemplateSessionKey() As String
        Get
            Return Me.TemplateSessionKeyField
        End Get
        Set
            ' Stored as given. Nothing checks that it matches any
            ' ComparisonPointDefinition.SessionKey.
            If (Object.ReferenceEquals(Me.TemplateSessionKeyField, value) <> true) Then
                Me.TemplateSessionKeyField = value
                Me.RaisePropertyChanged("TemplateSessionKey")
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

'''<summary>
'''Quando si usano le classi generate in un servizio DataContract (ad esempio, WCF), ciò indica che verranno serializzate per lo scambio di oggetti con client e server WCF.
'''</summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="ComparisonPointDefinition", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class ComparisonPointDefinition
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' ComparisonPointDefinition pairs a session key with the label shown for that session in a
    ''' comparison report. It is the item type of
    ''' SessionComparisonReportDefinition.ComparisonPointDefinitions.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' May be Nothing if the label member is absent.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ComparisonPointLabelField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SessionKeyField As String
    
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
    Public Property ComparisonPointLabel() As String
        Get
            Return Me.ComparisonPointLabelField
        End Get
        Set
            ' An item already bound through a BindingList raises this when its label is replaced,
            ' which lets a bound view refresh that one row.
            If (Object.ReferenceEquals(Me.ComparisonPointLabelField, value) <> true) Then
                Me.ComparisonPointLabelField = value
                Me.RaisePropertyChanged("ComparisonPointLabel")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SessionKey() As String
        Get
            Return Me.SessionKeyField
        End Get
        Set
            ' Identity-based check; a fresh copy of the same key still notifies.
            If (Object.ReferenceEquals(Me.SessionKeyField, value) <> true) Then
                Me.SessionKeyField = value
                Me.RaisePropertyChanged("SessionKey")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Same snapshot-then-invoke pattern as in the other classes, so a handler removed concurrently
    ''' cannot cause a null call.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        ' When nothing is subscribed, the setter only stores the value.
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
