' Defines the data shapes a client exchanges with a report service over WCF: three
' report-definition requests (a question comparison built on one template session, a master
' question comparison and a master question merge), the PollingSessionsBySubscription grouping
' that the two master requests nest in a BindingList, and the ReportHeader describing a produced
' report. Each class pairs a private backing field with a DataMember property. Every setter except
' ExtensionData follows the same order: compare, store, then raise PropertyChanged through the
' class's own RaisePropertyChanged. Bound controls are therefore notified only when the setter's
' check sees a change. The DataContract Name and Namespace strings fix the wire form, not the VB
' class names. ExtensionData carries along any incoming members these classes do not declare.
Option Strict On
Option Explicit On



''' <summary>
''' The serializer matches incoming elements by the Name and Namespace given here, so renaming the
''' VB class leaves the wire format intact, but editing either string stops the service's messages
''' from mapping onto this type. DebuggerStepThrough makes the debugger step over these accessors.
''' Serializable, together with the field attributes below, lets the same objects also pass through
''' the binary formatter.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="QuestionComparisonReportDefinition", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class QuestionComparisonReportDefinition
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' NonSerialized keeps this out of binary-formatter output. The data-contract serializer fills
    ''' it through ExtensionData with any elements of an incoming message that match none of the
    ''' DataMembers here, and writes them back out when the object is sent again, so a
    ''' read-modify-send round trip keeps them.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets a binary stream without this field still deserialize. A message that
    ''' omits the element also leaves it Nothing, because the DataMember is not marked required, so
    ''' callers must check for Nothing before iterating.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ComparisonPointDefinitionsField As System.ComponentModel.BindingList(Of ComparisonPointDefinition)
    
    ''' <summary>
    ''' An omitted element or older stream leaves this False, the Boolean default.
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
    
    ''' <summary>
    ''' Browsable(False) hides this from property grids and designers. Unlike every other property
    ''' in the class, its setter stores without comparing and raises no PropertyChanged.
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
    ''' The getter hands out the stored list itself. Adding or removing items therefore changes this
    ''' object's contents in place without raising PropertyChanged here; only assigning a different
    ''' list instance does. Code that must react to item edits has to listen to the BindingList's
    ''' own ListChanged event.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ComparisonPointDefinitions() As System.ComponentModel.BindingList(Of ComparisonPointDefinition)
        Get
            Return Me.ComparisonPointDefinitionsField
        End Get
        Set
            ' This is a reference check. Assigning the list already held is a no-op, while a
            ' different list holding identical items still counts as a change, is stored and
            ' raises the event.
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
            ' Boolean.Equals compares by value. Setting True while the field already holds True
            ' raises nothing; switching from False to True raises exactly one PropertyChanged.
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
            ' Strings are compared by reference, not content. Suppose the field holds text built
            ' by concatenation and an equal string is then read back from a text box. The check
            ' sees two objects, stores the new one and raises PropertyChanged even though the text
            ' is unchanged. Assigning Nothing over Nothing raises nothing.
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
            ' The same reference rule applies: an empty string replacing Nothing counts as a
            ' change and notifies.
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
    
    ''' <summary>
    ''' This single session key is the only session reference in this definition. The two master
    ''' definitions below instead combine MasterSessionKey with a list of per-subscription session
    ''' keys.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TemplateSessionKey() As String
        Get
            Return Me.TemplateSessionKeyField
        End Get
        Set
            If (Object.ReferenceEquals(Me.TemplateSessionKeyField, value) <> true) Then
                Me.TemplateSessionKeyField = value
                Me.RaisePropertyChanged("TemplateSessionKey")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' VB's RaiseEvent does nothing when no handler is attached, so the setters work before any
    ''' binding exists, including while the serializer populates a fresh object.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Every setter passes its property name here as a literal string. The string must match the
    ''' property name exactly, because binding engines look the property up by that name. A typo
    ''' raises no error; it only leaves bound controls showing stale values.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' Handlers run synchronously on the thread that called the setter, after the field has
        ' already been updated. A handler that throws surfaces the exception to the setter's
        ' caller, but the new value stays stored.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' This type has the same members as MasterQuestionMergeReportDefinition below, plus
''' IncludeTotalComparisonPoint. In place of a list of comparison points, it carries a master
''' session key and session keys grouped by subscription.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="MasterQuestionComparisonReportDefinition", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class MasterQuestionComparisonReportDefinition
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' A message or binary stream lacking this member leaves the flag False.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IncludeTotalComparisonPointField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MasterSessionKeyField As String
    
    ''' <summary>
    ''' Each element groups session keys under one subscription key. The list is Nothing when the
    ''' element is absent, and nothing in this class stops two elements from carrying the same
    ''' subscription key.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollingSessionsBySubscriptionsField As System.ComponentModel.BindingList(Of PollingSessionsBySubscription)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportDescriptorField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportNoteField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportSubtitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportTitleField As String
    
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
    Public Property IncludeTotalComparisonPoint() As Boolean
        Get
            Return Me.IncludeTotalComparisonPointField
        End Get
        Set
            ' This uses the same value comparison as the other Boolean setters: only a real flip
            ' between True and False notifies.
            If (Me.IncludeTotalComparisonPointField.Equals(value) <> true) Then
                Me.IncludeTotalComparisonPointField = value
                Me.RaisePropertyChanged("IncludeTotalComparisonPoint")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MasterSessionKey() As String
        Get
            Return Me.MasterSessionKeyField
        End Get
        Set
            ' The key is compared by reference, so an equal key held in a new string instance
            ' still raises PropertyChanged once.
            If (Object.ReferenceEquals(Me.MasterSessionKeyField, value) <> true) Then
                Me.MasterSessionKeyField = value
                Me.RaisePropertyChanged("MasterSessionKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollingSessionsBySubscriptions() As System.ComponentModel.BindingList(Of PollingSessionsBySubscription)
        Get
            Return Me.PollingSessionsBySubscriptionsField
        End Get
        Set
            ' Replacing the whole list notifies here. Editing a nested element's
            ' PollingSessionKeys does not bubble up, since that element raises its own
            ' PropertyChanged only to its own handlers.
            If (Object.ReferenceEquals(Me.PollingSessionsBySubscriptionsField, value) <> true) Then
                Me.PollingSessionsBySubscriptionsField = value
                Me.RaisePropertyChanged("PollingSessionsBySubscriptions")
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
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' This is Protected so a derived class could raise the notification for its own properties.
    ''' Each class in this file keeps its own copy because none shares a base type beyond Object.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' This small grouping element is the item type of PollingSessionsBySubscriptions in both master
''' definitions, pairing one subscription key with the session keys listed under it. For example, a
''' request covering two subscriptions with three and one sessions serializes as two of these
''' elements, holding three strings and one string respectively.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="PollingSessionsBySubscription", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class PollingSessionsBySubscription
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Plain strings carry no per-item notification beyond the BindingList's ListChanged. An empty
    ''' list and Nothing are distinct on the wire: the first is written as an empty element, the
    ''' second as a nil element.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollingSessionKeysField As System.ComponentModel.BindingList(Of String)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollingSubscriptionKeyField As String
    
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
    Public Property PollingSessionKeys() As System.ComponentModel.BindingList(Of String)
        Get
            Return Me.PollingSessionKeysField
        End Get
        Set
            ' Assigning a different list instance notifies; adding a key to the current list does
            ' not.
            If (Object.ReferenceEquals(Me.PollingSessionKeysField, value) <> true) Then
                Me.PollingSessionKeysField = value
                Me.RaisePropertyChanged("PollingSessionKeys")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollingSubscriptionKey() As String
        Get
            Return Me.PollingSubscriptionKeyField
        End Get
        Set
            ' Reference comparison, as in the other string setters.
            If (Object.ReferenceEquals(Me.PollingSubscriptionKeyField, value) <> true) Then
                Me.PollingSubscriptionKeyField = value
                Me.RaisePropertyChanged("PollingSubscriptionKey")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' PropertyChanged is raised with this object as sender, so a handler shared across several
        ' groups can tell which subscription's entry changed.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' This type has the same members as MasterQuestionComparisonReportDefinition, minus
''' IncludeTotalComparisonPoint. Code that copies one into the other must drop or supply that flag.
''' The two are separate contracts with different names, so an instance of one is not accepted where
''' the other is expected.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="MasterQuestionMergeReportDefinition", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class MasterQuestionMergeReportDefinition
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MasterSessionKeyField As String
    
    ''' <summary>
    ''' The list is shared by reference with whoever assigned it. Editing the caller's list
    ''' afterwards changes what this definition will serialize, without any notification.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PollingSessionsBySubscriptionsField As System.ComponentModel.BindingList(Of PollingSessionsBySubscription)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportDescriptorField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportNoteField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportSubtitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportTitleField As String
    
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
    Public Property MasterSessionKey() As String
        Get
            Return Me.MasterSessionKeyField
        End Get
        Set
            ' As in the comparison definition, this key is compared by reference before being
            ' stored and announced.
            If (Object.ReferenceEquals(Me.MasterSessionKeyField, value) <> true) Then
                Me.MasterSessionKeyField = value
                Me.RaisePropertyChanged("MasterSessionKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property PollingSessionsBySubscriptions() As System.ComponentModel.BindingList(Of PollingSessionsBySubscription)
        Get
            Return Me.PollingSessionsBySubscriptionsField
        End Get
        Set
            ' Assigning Nothing over a populated list counts as a change and notifies; assigning
            ' Nothing again does not.
            If (Object.ReferenceEquals(Me.PollingSessionsBySubscriptionsField, value) <> true) Then
                Me.PollingSessionsBySubscriptionsField = value
                Me.RaisePropertyChanged("PollingSessionsBySubscriptions")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportDescriptor() As String
        Get
            Return Me.ReportDescriptorField
        End Get
        Set
            ' The descriptor, title, subtitle and note setters here repeat the reference check
            ' used elsewhere, so each raises at most one event per distinct string instance
            ' assigned.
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
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' This is the merge definition's own notification path, independent of the otherwise identical
    ''' method in the comparison definition.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Unlike the three definitions, this type describes a report as a result rather than as a request.
''' It carries its key, a URL string, a file type and a view-model identifier, alongside the same
''' title, subtitle, note and descriptor texts the definitions carry.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="ReportHeader", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRole"),  _
 System.SerializableAttribute()>  _
Public Class ReportHeader
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportDescriptorField As String
    
    ''' <summary>
    ''' When never set or absent from the message, this enum field holds the enumeration member
    ''' whose value is zero. The data-contract serializer throws on an incoming value the
    ''' enumeration does not declare, instead of storing it.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportFileTypeField As OutcomesModels.ReportHeader.ReportFileTypeEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportKeyField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportNoteField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportSubtitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportTitleField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportURLField As String
    
    ''' <summary>
    ''' This field follows the same defaulting and unknown-value rule as ReportFileTypeField.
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
    Public Property ReportFileType() As OutcomesModels.ReportHeader.ReportFileTypeEnumeration
        Get
            Return Me.ReportFileTypeField
        End Get
        Set
            ' Enum.Equals compares by value, so assigning the member already held raises nothing,
            ' while any other member notifies once.
            If (Me.ReportFileTypeField.Equals(value) <> true) Then
                Me.ReportFileTypeField = value
                Me.RaisePropertyChanged("ReportFileType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportKey() As String
        Get
            Return Me.ReportKeyField
        End Get
        Set
            ' The key is compared by reference, so reassigning an equal key read back from a
            ' message still raises PropertyChanged.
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
    Public Property ReportURL() As String
        Get
            Return Me.ReportURLField
        End Get
        Set
            ' The URL is stored exactly as given, with no validation or normalisation. Only the
            ' reference check decides whether to notify.
            If (Object.ReferenceEquals(Me.ReportURLField, value) <> true) Then
                Me.ReportURLField = value
                Me.RaisePropertyChanged("ReportURL")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReportViewModelID() As OutcomesModels.ReportHeader.ReportViewModelIDEnumeration
        Get
            Return Me.ReportViewModelIDField
        End Get
        Set
            ' This uses the same value comparison as ReportFileType: notification fires only on a
            ' change of enumeration member.
            If (Me.ReportViewModelIDField.Equals(value) <> true) Then
                Me.ReportViewModelIDField = value
                Me.RaisePropertyChanged("ReportViewModelID")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' This is ReportHeader's notification path. Together with the setters above, it lets a list of
    ''' headers bound to a grid refresh a row when one header's fields are reassigned.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
