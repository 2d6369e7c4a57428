' Defines the data contracts for comparison and merge reports exchanged under the service's data
' contract namespace. A QuestionComparisonReport holds header strings, a view-model identifier and
' a list of Comparison objects. Each Comparison pairs a list of SeriesDefinition entries (label,
' ordinal and red, green and blue components) with a list of ComparisonPoint entries, and each
' ComparisonPoint holds a label and a list of SeriesPoint values, each with an absolute and a
' percent figure. MasterQuestionMergeReport carries the same header members but a list of
' MergedResponseSummary items instead of comparisons. Every class keeps unknown incoming members
' in ExtensionData so they survive a round trip, and raises PropertyChanged from a setter only
' when the stored value differs, so the objects can be bound directly to UI controls.
Option Strict On
Option Explicit On



''' <summary>
''' One comparison within a QuestionComparisonReport. On the wire the element is matched by the Name
''' and Namespace given in DataContract, not by the VB class name, so changing either of those
''' breaks exchange with the other side. Serializable also lets the type pass through runtime
''' formatters, which work on the private fields rather than on the properties.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Comparison", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class Comparison
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Holds members the incoming data carried that this contract does not declare, so they can be
    ''' written back out unchanged. NonSerialized keeps it out of field-based formatters, so it
    ''' survives only through the data contract path.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets field-based deserialization accept streams that lack this field. The list
    ''' then stays Nothing, as it does until something assigns it, so readers must test for Nothing
    ''' before enumerating.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ComparisonPointsField As System.ComponentModel.BindingList(Of ComparisonPoint)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LabelField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SeriesDefinitionsField As System.ComponentModel.BindingList(Of SeriesDefinition)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TagField As String
    
    ''' <summary>
    ''' Browsable(false) hides this plumbing from property grids and designers. The setter stores
    ''' whatever it is given and raises no PropertyChanged, because it carries no display value.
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
    ''' DataMember sits on the property, so the data contract serializer reads and writes through
    ''' the getter and setter. With no Order given, members are written in alphabetical order, so
    ''' renaming a property changes both its element name and its position.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ComparisonPoints() As System.ComponentModel.BindingList(Of ComparisonPoint)
        Get
            Return Me.ComparisonPointsField
        End Get
        Set
            ' Reference comparison: assigning the same list instance again raises nothing, while
            ' assigning a different list with identical items raises PropertyChanged. Adding or
            ' removing items inside the list never reaches this setter; BindingList reports those
            ' through its own ListChanged event.
            If (Object.ReferenceEquals(Me.ComparisonPointsField, value) <> true) Then
                Me.ComparisonPointsField = value
                Me.RaisePropertyChanged("ComparisonPoints")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Label() As String
        Get
            Return Me.LabelField
        End Get
        Set
            ' Strings are compared by reference, not by content. Setting Label to the literal "A"
            ' twice raises one event, but setting it to "A" and then to New String("A"c, 1) raises
            ' a second one, since the two instances differ although the text is equal.
            If (Object.ReferenceEquals(Me.LabelField, value) <> true) Then
                Me.LabelField = value
                Me.RaisePropertyChanged("Label")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SeriesDefinitions() As System.ComponentModel.BindingList(Of SeriesDefinition)
        Get
            Return Me.SeriesDefinitionsField
        End Get
        Set
            If (Object.ReferenceEquals(Me.SeriesDefinitionsField, value) <> true) Then
                Me.SeriesDefinitionsField = value
                Me.RaisePropertyChanged("SeriesDefinitions")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Tag() As String
        Get
            Return Me.TagField
        End Get
        Set
            ' Same reference test as Label. Nothing to Nothing raises no event, while Nothing to
            ' any string does.
            If (Object.ReferenceEquals(Me.TagField, value) <> true) Then
                Me.TagField = value
                Me.RaisePropertyChanged("Tag")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' VB creates a hidden PropertyChangedEvent backing field for this event, and
    ''' RaisePropertyChanged reads that field directly.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Shared by every notifying setter in this class. It is Protected, so a subclass can announce
    ''' changes under its own property names.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' The delegate is copied to a local first. A handler removed on another thread between the
        ' test and the call therefore cannot leave Nothing to invoke.
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        ' With no subscribers the field is Nothing and the call does nothing. That is the case
        ' while the serializer fills a freshly created object.
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

''' <summary>
''' One labelled point of a Comparison, holding the SeriesPoint values recorded at that point. The
''' same contract rules as Comparison apply: the wire name comes from the attribute, and members are
''' matched by property name.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="ComparisonPoint", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class ComparisonPoint
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ComparisonPointLabelField As String
    
    ''' <summary>
    ''' SeriesPoint implements INotifyPropertyChanged, so a BindingList of it subscribes to each
    ''' item. It turns an item's PropertyChanged into a ListChanged notification of type
    ''' ItemChanged, so editing one point's values reaches whoever watches this list, not this
    ''' object's PropertyChanged.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SeriesPointsField As System.ComponentModel.BindingList(Of SeriesPoint)
    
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
            ' Reference test as in Comparison.Label: equal text held in a different string
            ' instance still raises PropertyChanged.
            If (Object.ReferenceEquals(Me.ComparisonPointLabelField, value) <> true) Then
                Me.ComparisonPointLabelField = value
                Me.RaisePropertyChanged("ComparisonPointLabel")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SeriesPoints() As System.ComponentModel.BindingList(Of SeriesPoint)
        Get
            Return Me.SeriesPointsField
        End Get
        Set
            ' Raises PropertyChanged only when the whole list instance is replaced. Replacing it
            ' also drops the old list's item subscriptions from whoever bound to it, so bound
            ' views must rebind on this event.
            If (Object.ReferenceEquals(Me.SeriesPointsField, value) <> true) Then
                Me.SeriesPointsField = value
                Me.RaisePropertyChanged("SeriesPoints")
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
''' Describes one series of a Comparison: a label, an ordinal and a colour split into three integer
''' components. Each component is sent as its own member rather than as one packed colour value.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="SeriesDefinition", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class SeriesDefinition
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' The three colour components are plain Integers with no range check. A value such as 300 or
    ''' -1 is stored and sent as given, so any clamping to a colour range has to happen where a
    ''' colour is built from them.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SeriesColorBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SeriesColorGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SeriesColorRedField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SeriesLabelField As String
    
    ''' <summary>
    ''' Only an Integer. Nothing here enforces uniqueness or a starting value across the definitions
    ''' of one comparison.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SeriesOrdinalField As Integer
    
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
    Public Property SeriesColorBlue() As Integer
        Get
            Return Me.SeriesColorBlueField
        End Get
        Set
            ' Value types compare with Equals rather than by reference. Setting SeriesColorBlue
            ' from 0 to 0 raises nothing, and from 0 to 255 raises one event.
            If (Me.SeriesColorBlueField.Equals(value) <> true) Then
                Me.SeriesColorBlueField = value
                Me.RaisePropertyChanged("SeriesColorBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SeriesColorGreen() As Integer
        Get
            Return Me.SeriesColorGreenField
        End Get
        Set
            If (Me.SeriesColorGreenField.Equals(value) <> true) Then
                Me.SeriesColorGreenField = value
                Me.RaisePropertyChanged("SeriesColorGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SeriesColorRed() As Integer
        Get
            Return Me.SeriesColorRedField
        End Get
        Set
            If (Me.SeriesColorRedField.Equals(value) <> true) Then
                Me.SeriesColorRedField = value
                Me.RaisePropertyChanged("SeriesColorRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SeriesLabel() As String
        Get
            Return Me.SeriesLabelField
        End Get
        Set
            ' Reference test on the string, as in Comparison.Label.
            If (Object.ReferenceEquals(Me.SeriesLabelField, value) <> true) Then
                Me.SeriesLabelField = value
                Me.RaisePropertyChanged("SeriesLabel")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SeriesOrdinal() As Integer
        Get
            Return Me.SeriesOrdinalField
        End Get
        Set
            ' Changing the ordinal only raises PropertyChanged. The SeriesDefinitions list holding
            ' this item is not reordered, though its ListChanged reports the item change.
            If (Me.SeriesOrdinalField.Equals(value) <> true) Then
                Me.SeriesOrdinalField = value
                Me.RaisePropertyChanged("SeriesOrdinal")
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
''' A single value within a ComparisonPoint, given both as an absolute figure and as a percent
''' figure, with an optional tag.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="SeriesPoint", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class SeriesPoint
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Single keeps about seven significant digits. A count of 16777217 is stored as 16777216, so
    ''' large absolute values lose exactness once they pass through this field.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SeriesPointValueAbsoluteField As Single
    
    ''' <summary>
    ''' Nothing in this class derives the percent from the absolute value or checks them against
    ''' each other. A value such as 150 or -5 is kept as given, and the scale it is on is not fixed
    ''' here.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SeriesPointValuePercentField As Single
    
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
    Public Property SeriesPointValueAbsolute() As Single
        Get
            Return Me.SeriesPointValueAbsoluteField
        End Get
        Set
            ' Single.Equals treats two NaN values as equal, so assigning NaN over NaN raises no
            ' event. The = operator would report them unequal.
            If (Me.SeriesPointValueAbsoluteField.Equals(value) <> true) Then
                Me.SeriesPointValueAbsoluteField = value
                Me.RaisePropertyChanged("SeriesPointValueAbsolute")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SeriesPointValuePercent() As Single
        Get
            Return Me.SeriesPointValuePercentField
        End Get
        Set
            If (Me.SeriesPointValuePercentField.Equals(value) <> true) Then
                Me.SeriesPointValuePercentField = value
                Me.RaisePropertyChanged("SeriesPointValuePercent")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Tag() As String
        Get
            Return Me.TagField
        End Get
        Set
            ' Reference test on the string, as in Comparison.Label.
            If (Object.ReferenceEquals(Me.TagField, value) <> true) Then
                Me.TagField = value
                Me.RaisePropertyChanged("Tag")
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
''' Top of the comparison tree: header strings, a view-model identifier and the Comparisons list.
''' Serialization walks Comparisons, then each Comparison's SeriesDefinitions and ComparisonPoints,
''' then each point's SeriesPoints, reaching every type through its declared property type.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="QuestionComparisonReport", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class QuestionComparisonReport
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Stays Nothing until assigned or read from incoming data. An empty report and a report
    ''' without this member are therefore different states to a reader.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ComparisonsField As System.ComponentModel.BindingList(Of Comparison)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportDescriptorField As String
    
    ''' <summary>
    ''' Only a string. Nothing here checks its format or whether it is unique.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportNoteField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportSubtitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportTitleField As String
    
    ''' <summary>
    ''' Typed by the enumeration declared under OutcomesModels.ReportHeader, so both ends must share
    ''' that enumeration for values to match.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportViewModelIDField As OutcomesModels.ReportHeader.ReportViewModelIDEnumeration
    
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
    Public Property Comparisons() As System.ComponentModel.BindingList(Of Comparison)
        Get
            Return Me.ComparisonsField
        End Get
        Set
            ' Replacing the list raises PropertyChanged, but changes inside any Comparison, or
            ' inside that Comparison's own lists, never surface through this object's event.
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
            ' Enum Equals compares the underlying values. The argument is boxed for the call,
            ' which costs an allocation but does not change the result.
            If (Me.ReportViewModelIDField.Equals(value) <> true) Then
                Me.ReportViewModelIDField = value
                Me.RaisePropertyChanged("ReportViewModelID")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Same copy-then-test pattern as in the other classes. Each class keeps its own copy because
    ''' the classes share no base type.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

''' <summary>
''' Carries the same header members as QuestionComparisonReport under the same names, but its body
''' is a list of MergedResponseSummary items. The two classes share no base type, so a change to the
''' header must be made in both.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="MasterQuestionMergeReport", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class MasterQuestionMergeReport
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Follows the same rule as Comparisons: it stays Nothing until set, and PropertyChanged fires
    ''' only when the whole list instance is replaced.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MergedResponseSummariesField As System.ComponentModel.BindingList(Of MergedResponseSummary)
    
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
    Public Property MergedResponseSummaries() As System.ComponentModel.BindingList(Of MergedResponseSummary)
        Get
            Return Me.MergedResponseSummariesField
        End Get
        Set
            ' Assigning a list with the same items but a different instance still raises
            ' PropertyChanged, because only the reference is compared.
            If (Object.ReferenceEquals(Me.MergedResponseSummariesField, value) <> true) Then
                Me.MergedResponseSummariesField = value
                Me.RaisePropertyChanged("MergedResponseSummaries")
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
            ' Enum values compare by underlying value, so reassigning the current member raises
            ' nothing.
            If (Me.ReportViewModelIDField.Equals(value) <> true) Then
                Me.ReportViewModelIDField = value
                Me.RaisePropertyChanged("ReportViewModelID")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Raises PropertyChanged with the given name without checking that a property of that name
    ''' exists. A misspelled name reaches handlers unchanged and bound controls simply ignore it.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
