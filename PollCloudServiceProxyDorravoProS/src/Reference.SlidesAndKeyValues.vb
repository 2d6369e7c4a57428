' Defines the data contract classes for slide groups, slides, answer groups and possible-value
' entries, which DataContractSerializer converts to and from XML using the contract name and
' namespace declared on each class. Each class keeps its state in private fields and exposes each
' field through a DataMember property. Those setters call RaisePropertyChanged so that bound UI
' can react through INotifyPropertyChanged. A setter raises the event only when the incoming value
' differs from the stored one. ExtensionData holds incoming members that match no property, so
' they are written back out when the same object is serialized again. A SlideGroup holds its
' AnswerGroup objects in a BindingList, and a Slide holds one Question object.
Option Strict On
Option Explicit On



<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="SlideGroup", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Partial Public Class SlideGroup
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' NonSerialized keeps the extension data out of the formatter-based serialization that
    ''' SerializableAttribute enables. The data contract serializer reaches it through the
    ''' IExtensibleDataObject interface instead.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets formatter-based deserialization accept a stream that lacks this field,
    ''' which then stays Nothing. The list is never created here, so callers must check for Nothing
    ''' or assign a list before adding AnswerGroup items.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerGroupsField As Global.System.ComponentModel.BindingList(Of AnswerGroup)
    
    ''' <summary>
    ''' This is 0 until it is assigned or deserialized. OptionalField keeps a missing value from
    ''' failing formatter-based deserialization.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideGroupIDField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideGroupNameField As String
    
    ''' <summary>
    ''' Until assigned, this holds the enumeration value whose underlying number is zero.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideGroupTypeField As Global.PollModels.SlideGroup.SlideGroupTypeEnumeration
    
    ''' <summary>
    ''' Browsable(False) hides this property from property grids and designer binding lists. Unlike
    ''' the data members below, its setter stores the value without raising PropertyChanged.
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
    ''' A DataMember with no Name keeps the property name as the XML element name. With no Order
    ''' set, the serializer writes members alphabetically, so renaming a property changes both its
    ''' wire name and its position.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerGroups() As Global.System.ComponentModel.BindingList(Of AnswerGroup)
        Get
            Return Me.AnswerGroupsField
        End Get
        Set
            ' The list is compared by reference. Assigning the same list instance again raises
            ' nothing. Adding or removing items never passes through this setter, so SlideGroup
            ' raises no PropertyChanged for those changes; listeners that need them must handle
            ' the list's own ListChanged event.
            If (Object.ReferenceEquals(Me.AnswerGroupsField, value) <> true) Then
                Me.AnswerGroupsField = value
                ' The property name is passed as a literal string. If the property is renamed,
                ' this string must change with it, or bound listeners will watch a name that no
                ' longer exists.
                Me.RaisePropertyChanged("AnswerGroups")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SlideGroupID() As Integer
        Get
            Return Me.SlideGroupIDField
        End Get
        Set
            ' Integer Equals compares values. Writing the current value, such as 0 on a fresh
            ' object, raises no event, while changing 0 to 5 raises exactly one.
            If (Me.SlideGroupIDField.Equals(value) <> true) Then
                Me.SlideGroupIDField = value
                Me.RaisePropertyChanged("SlideGroupID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SlideGroupName() As String
        Get
            Return Me.SlideGroupNameField
        End Get
        Set
            ' Strings are compared by reference, not by content. A new String instance holding the
            ' same text as the stored one still counts as a change and raises the event. Assigning
            ' Nothing when the field is already Nothing raises nothing.
            If (Object.ReferenceEquals(Me.SlideGroupNameField, value) <> true) Then
                Me.SlideGroupNameField = value
                Me.RaisePropertyChanged("SlideGroupName")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SlideGroupType() As Global.PollModels.SlideGroup.SlideGroupTypeEnumeration
        Get
            Return Me.SlideGroupTypeField
        End Get
        Set
            ' Enum Equals compares underlying values, so only a different enumeration value raises
            ' SlideGroupType.
            If (Me.SlideGroupTypeField.Equals(value) <> true) Then
                Me.SlideGroupTypeField = value
                Me.RaisePropertyChanged("SlideGroupType")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Declaring this event makes VB create a hidden delegate field named PropertyChangedEvent,
    ''' which RaisePropertyChanged reads directly.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' This method is Protected, so other Partial declarations of SlideGroup and any subclass can
    ''' signal changes for members they add.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' The delegate is copied to a local first. If another thread removes the last handler
        ' between the Nothing test and the call, the call still runs on the copy and never on
        ' Nothing.
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        ' With no subscribers the delegate is Nothing and the call is skipped, so setters still
        ' work on objects that nobody is listening to.
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Slide", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Partial Public Class Slide
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' As in the other classes, this is kept out of formatter serialization. It holds unknown
    ''' incoming members so the data contract serializer can round-trip them.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' The ordinal fields are plain integers that start at 0. Nothing in this class checks their
    ''' range or ties them to other slides, so any integer, including a negative one, is accepted.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private CompareSlide1OrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private CompareSlide2OrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private FilterAnswerOrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private FilterSlideOrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private FilteredSlideOrdinalField As Integer
    
    ''' <summary>
    ''' The string fields start as Nothing. A caller must allow for that before using them as text.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MasterSlideExternalIDField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MasterSlideKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MediaAssetKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollOrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollingDispositionField As Global.PollModels.Slide.PollingDispositionEnumeration
    
    ''' <summary>
    ''' This holds a reference to a single Question object and stays Nothing until it is assigned or
    ''' deserialized.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private QuestionField As Question
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResponseCollectionTypeField As Global.PollModels.Slide.ResponseCollectionTypeEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideGroupIDField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideOrdinalField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SlideTypeField As Global.PollModels.Slide.SlideTypeEnumeration
    
    ''' <summary>
    ''' This property is hidden from designers. Replacing the extension data raises no
    ''' PropertyChanged.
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
    Public Property CompareSlide1Ordinal() As Integer
        Get
            Return Me.CompareSlide1OrdinalField
        End Get
        Set
            ' Values are compared, so an unchanged ordinal raises nothing, while a change from 2
            ' to 3 raises CompareSlide1Ordinal once.
            If (Me.CompareSlide1OrdinalField.Equals(value) <> true) Then
                Me.CompareSlide1OrdinalField = value
                Me.RaisePropertyChanged("CompareSlide1Ordinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property CompareSlide2Ordinal() As Integer
        Get
            Return Me.CompareSlide2OrdinalField
        End Get
        Set
            If (Me.CompareSlide2OrdinalField.Equals(value) <> true) Then
                Me.CompareSlide2OrdinalField = value
                Me.RaisePropertyChanged("CompareSlide2Ordinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property FilterAnswerOrdinal() As Integer
        Get
            Return Me.FilterAnswerOrdinalField
        End Get
        Set
            If (Me.FilterAnswerOrdinalField.Equals(value) <> true) Then
                Me.FilterAnswerOrdinalField = value
                Me.RaisePropertyChanged("FilterAnswerOrdinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property FilterSlideOrdinal() As Integer
        Get
            Return Me.FilterSlideOrdinalField
        End Get
        Set
            If (Me.FilterSlideOrdinalField.Equals(value) <> true) Then
                Me.FilterSlideOrdinalField = value
                Me.RaisePropertyChanged("FilterSlideOrdinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property FilteredSlideOrdinal() As Integer
        Get
            Return Me.FilteredSlideOrdinalField
        End Get
        Set
            If (Me.FilteredSlideOrdinalField.Equals(value) <> true) Then
                Me.FilteredSlideOrdinalField = value
                Me.RaisePropertyChanged("FilteredSlideOrdinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MasterSlideExternalID() As String
        Get
            Return Me.MasterSlideExternalIDField
        End Get
        Set
            ' Strings are compared by reference, as in SlideGroupName, so equal text in a new
            ' String instance still raises MasterSlideExternalID.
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
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MediaAssetKey() As String
        Get
            Return Me.MediaAssetKeyField
        End Get
        Set
            ' Assigning an empty string where the field is Nothing counts as a change, because the
            ' two are different references.
            If (Object.ReferenceEquals(Me.MediaAssetKeyField, value) <> true) Then
                Me.MediaAssetKeyField = value
                Me.RaisePropertyChanged("MediaAssetKey")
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
    Public Property PollingDisposition() As Global.PollModels.Slide.PollingDispositionEnumeration
        Get
            Return Me.PollingDispositionField
        End Get
        Set
            ' Only a different enumeration value passes this check, so repeated writes of the same
            ' disposition raise no further events.
            If (Me.PollingDispositionField.Equals(value) <> true) Then
                Me.PollingDispositionField = value
                Me.RaisePropertyChanged("PollingDisposition")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Question() As Question
        Get
            Return Me.QuestionField
        End Get
        Set
            ' The Question is compared by reference. A different Question instance with identical
            ' contents still raises the event. Editing properties on the current Question never
            ' reaches this setter and raises nothing on the Slide.
            If (Object.ReferenceEquals(Me.QuestionField, value) <> true) Then
                Me.QuestionField = value
                Me.RaisePropertyChanged("Question")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ResponseCollectionType() As Global.PollModels.Slide.ResponseCollectionTypeEnumeration
        Get
            Return Me.ResponseCollectionTypeField
        End Get
        Set
            If (Me.ResponseCollectionTypeField.Equals(value) <> true) Then
                Me.ResponseCollectionTypeField = value
                Me.RaisePropertyChanged("ResponseCollectionType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SlideGroupID() As Integer
        Get
            Return Me.SlideGroupIDField
        End Get
        Set
            ' SlideGroup has a property with this same name, but each class raises its own event
            ' for it. A listener attached to one object is not told of changes on the other.
            If (Me.SlideGroupIDField.Equals(value) <> true) Then
                Me.SlideGroupIDField = value
                Me.RaisePropertyChanged("SlideGroupID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SlideOrdinal() As Integer
        Get
            Return Me.SlideOrdinalField
        End Get
        Set
            If (Me.SlideOrdinalField.Equals(value) <> true) Then
                Me.SlideOrdinalField = value
                Me.RaisePropertyChanged("SlideOrdinal")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SlideType() As Global.PollModels.Slide.SlideTypeEnumeration
        Get
            Return Me.SlideTypeField
        End Get
        Set
            If (Me.SlideTypeField.Equals(value) <> true) Then
                Me.SlideTypeField = value
                Me.RaisePropertyChanged("SlideType")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' This event is backed by the hidden PropertyChangedEvent field, which RaisePropertyChanged
    ''' copies before invoking.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' The local copy guards against the subscriber list emptying between the Nothing test and
        ' the call.
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="MetadataKeyPossibleValue", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Partial Public Class MetadataKeyPossibleValue
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Formatter serialization does not write this field. The data contract serializer fills it
    ''' through IExtensibleDataObject when incoming XML has members this class does not declare.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PossibleValueField As String
    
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
    ''' This is the class's only data member. SearchKeyPossibleValue has the same shape, but the two
    ''' stay distinct on the wire because each declares its own contract name.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PossibleValue() As String
        Get
            Return Me.PossibleValueField
        End Get
        Set
            ' Strings are compared by reference, so text equal to the stored value but in a new
            ' instance still raises PossibleValue.
            If (Object.ReferenceEquals(Me.PossibleValueField, value) <> true) Then
                Me.PossibleValueField = value
                Me.RaisePropertyChanged("PossibleValue")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' This follows the same pattern as the other classes: read the delegate once, and skip the
    ''' call when there are no subscribers.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="SearchKeyPossibleValue", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Partial Public Class SearchKeyPossibleValue
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' This starts as Nothing. OptionalField lets formatter-based deserialization succeed when the
    ''' stream lacks the field.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PossibleValueField As String
    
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
    Public Property PossibleValue() As String
        Get
            Return Me.PossibleValueField
        End Get
        Set
            ' A reference check decides whether to raise the event, so a null-to-null assignment
            ' is silent, while any new String instance raises it.
            If (Object.ReferenceEquals(Me.PossibleValueField, value) <> true) Then
                Me.PossibleValueField = value
                Me.RaisePropertyChanged("PossibleValue")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' The event is raised with this instance as sender, so a handler shared across many entries
    ''' can tell which one changed.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="AnswerGroup", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Partial Public Class AnswerGroup
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' This starts at 0, so assigning 0 to a fresh AnswerGroup raises no event.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerGroupIDField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerGroupNameField As String
    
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
    ''' This is serialized as element AnswerGroupID. Its alphabetical position puts it before
    ''' AnswerGroupName on the wire.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerGroupID() As Integer
        Get
            Return Me.AnswerGroupIDField
        End Get
        Set
            ' The integers are compared by value, so only a real change of identifier reaches
            ' listeners.
            If (Me.AnswerGroupIDField.Equals(value) <> true) Then
                Me.AnswerGroupIDField = value
                Me.RaisePropertyChanged("AnswerGroupID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerGroupName() As String
        Get
            Return Me.AnswerGroupNameField
        End Get
        Set
            ' Reference comparison applies here too: a name rebuilt with the same text still
            ' raises AnswerGroupName.
            If (Object.ReferenceEquals(Me.AnswerGroupNameField, value) <> true) Then
                Me.AnswerGroupNameField = value
                Me.RaisePropertyChanged("AnswerGroupName")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Listeners bound to items in a SlideGroup's AnswerGroups list hear about item edits through
    ''' this method, not through the SlideGroup's own event.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
