Imports System.ComponentModel
Imports System.Runtime.Serialization

''' <summary>
''' What the audience screen shows, as the service's data contract. Name and Namespace must match the service's contract.
''' </summary>
<System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="AudienceView", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRo"& _ 
    "le")>  _
Public Class AudienceView
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Holds any data members that the data contract serializer read but that this class does not
    ''' declare, so a message from a newer contract can be sent back without losing them.
    ''' NonSerialized keeps this field out of the runtime serialization that the Serializable
    ''' attribute turns on. The field is filled and read only by the data contract round trip,
    ''' through ExtensionData.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets a runtime-serialized stream that was written without this field still
    ''' deserialize. The field then keeps its default, which for an enumeration is its zero value.
    ''' The same holds for every field below that carries the attribute.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AnswerLabelTypeField As Global.PollModels.AudienceView.AnswerLabelTypeEnumeration
    
    ''' <summary>
    ''' String fields start as Nothing, not as an empty string. This is true both after construction
    ''' and when an optional field is missing from a stream, so code that reads these properties
    ''' must allow for Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AudienceMessageField As String
    
    ''' <summary>
    ''' The data members are listed in ordinal name order, not grouped by meaning. Keep that order
    ''' when adding one, so the layout still matches the order the service's contract sends them in.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private BackgroundStyleField As Global.PollModels.AudienceView.BackgroundStyleEnumeration
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ClosedStateMessageField As String
    
    ''' <summary>
    ''' DataPoint10 comes before DataPoint1 because of ordinal sorting, which the data contract
    ''' serializer uses for data members without an explicit Order. Comparing
    ''' "DataPoint10ForegroundBlue" with "DataPoint1ForegroundBlue", the first ten characters match.
    ''' At the eleventh, '0' (code 48) meets 'F' (code 70), so the 10 names sort first.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint10ForegroundBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint10ForegroundGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint10ForegroundRedField As Integer
    
    ''' <summary>
    ''' Each numbered data point has its own red, green and blue integers, thirty fields in all.
    ''' Nothing in this class limits their range, so any integer that the service or a caller
    ''' supplies is stored as is.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint1ForegroundBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint1ForegroundGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint1ForegroundRedField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint2ForegroundBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint2ForegroundGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint2ForegroundRedField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint3ForegroundBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint3ForegroundGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint3ForegroundRedField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint4ForegroundBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint4ForegroundGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint4ForegroundRedField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint5ForegroundBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint5ForegroundGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint5ForegroundRedField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint6ForegroundBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint6ForegroundGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint6ForegroundRedField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint7ForegroundBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint7ForegroundGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint7ForegroundRedField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint8ForegroundBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint8ForegroundGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint8ForegroundRedField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint9ForegroundBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint9ForegroundGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DataPoint9ForegroundRedField As Integer
    
    ''' <summary>
    ''' A Boolean field defaults to False. A message or stream that omits it therefore leaves the
    ''' flag False, not unset.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DisplayOnSecondaryScreenField As Boolean
    
    ''' <summary>
    ''' The drop shadow's colour is three integer channels, like the foreground triples, with an
    ''' opacity of its own stored beside them.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DropShadowBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DropShadowGreenField As Integer
    
    ''' <summary>
    ''' This is the only Double among the fields, and no range is enforced on it here.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DropShadowOpacityField As Double
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DropShadowRedField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ForegroundBlueField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ForegroundGreenField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ForegroundRedField As Integer
    
    ''' <summary>
    ''' Global. makes the type name resolve from the root namespace. This class is itself called
    ''' AudienceView, so without the prefix the nested enumeration types could be looked up relative
    ''' to this class or its namespace.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private GraphTypeField As Global.PollModels.AudienceView.GraphTypeEnumeration
    
    ''' <summary>
    ''' The ordinals are held as one string, and this class does no parsing of it. Its text passes
    ''' to and from the service unchanged.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private HighlightAnswerOrdinalsField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IdleStateMessageField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsResponseCounterVisibleField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private NonPollingMessageTextField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private OpenStateMessageField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResponseSummaryViewTypeField As Global.PollModels.AudienceView.ResponseSummaryViewTypeEnumeration
    
    ''' <summary>
    ''' Browsable(False) hides this property from designers and property grids. Its setter neither
    ''' compares values nor raises PropertyChanged, so bound code is never told when this bag
    ''' changes.
    ''' </summary>
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            ' The data contract serializer assigns this bag during deserialization and reads it
            ' back during serialization, which is what lets unknown members survive a round trip.
            Me.extensionDataField = value
        End Set
    End Property
    
    ''' <summary>
    ''' A DataMember with no Name uses the property name as the element name on the wire. Renaming
    ''' this property therefore changes the contract, and the service would no longer fill it. The
    ''' same holds for every data member below.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AnswerLabelType() As Global.PollModels.AudienceView.AnswerLabelTypeEnumeration
        Get
            Return Me.AnswerLabelTypeField
        End Get
        Set
            ' Enumerations and numbers are compared by value. If the value already held is
            ' assigned again, both the store and the event are skipped, so bound views are not
            ' refreshed for a no-op. For example, setting the same label type twice in a row
            ' raises PropertyChanged only once.
            If ((Me.AnswerLabelTypeField.Equals(value) <> true)) Then
                Me.AnswerLabelTypeField = value
                ' The field is stored before the event is raised. A handler that reads
                ' AnswerLabelType back therefore sees the new value, not the old one.
                Me.RaisePropertyChanged("AnswerLabelType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property AudienceMessage() As String
        Get
            Return Me.AudienceMessageField
        End Get
        Set
            ' Strings are compared by reference, not by text. A different string instance with the
            ' same characters counts as a change, so it is stored and the event is raised.
            ' Assigning Nothing over Nothing counts as no change.
            If (Object.ReferenceEquals(Me.AudienceMessageField, value) <> true) Then
                Me.AudienceMessageField = value
                ' The name passed here must match the property name exactly. A mismatch compiles,
                ' but bindings on this property would not be refreshed.
                Me.RaisePropertyChanged("AudienceMessage")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property BackgroundStyle() As Global.PollModels.AudienceView.BackgroundStyleEnumeration
        Get
            Return Me.BackgroundStyleField
        End Get
        Set
            If ((Me.BackgroundStyleField.Equals(value) <> true)) Then
                Me.BackgroundStyleField = value
                Me.RaisePropertyChanged("BackgroundStyle")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ClosedStateMessage() As String
        Get
            Return Me.ClosedStateMessageField
        End Get
        Set
            ' Suppose the field holds Nothing and an empty string is assigned. ReferenceEquals
            ' returns False, so the empty string is stored and the event is raised. After that the
            ' property no longer returns Nothing.
            If (Object.ReferenceEquals(Me.ClosedStateMessageField, value) <> true) Then
                Me.ClosedStateMessageField = value
                Me.RaisePropertyChanged("ClosedStateMessage")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint10ForegroundBlue() As Integer
        Get
            Return Me.DataPoint10ForegroundBlueField
        End Get
        Set
            ' Worked case: the field starts at 0. When 255 is assigned, Equals is False, so 255 is
            ' stored and "DataPoint10ForegroundBlue" is raised. Assigning 255 again finds them
            ' equal and does nothing.
            If ((Me.DataPoint10ForegroundBlueField.Equals(value) <> true)) Then
                Me.DataPoint10ForegroundBlueField = value
                ' Each block repeats the same number in its field name and in this string. When
                ' copying a block for another data point, update both, or the event will name a
                ' different property than the one that changed.
                Me.RaisePropertyChanged("DataPoint10ForegroundBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint10ForegroundGreen() As Integer
        Get
            Return Me.DataPoint10ForegroundGreenField
        End Get
        Set
            If ((Me.DataPoint10ForegroundGreenField.Equals(value) <> true)) Then
                Me.DataPoint10ForegroundGreenField = value
                Me.RaisePropertyChanged("DataPoint10ForegroundGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint10ForegroundRed() As Integer
        Get
            Return Me.DataPoint10ForegroundRedField
        End Get
        Set
            If ((Me.DataPoint10ForegroundRedField.Equals(value) <> true)) Then
                Me.DataPoint10ForegroundRedField = value
                Me.RaisePropertyChanged("DataPoint10ForegroundRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint1ForegroundBlue() As Integer
        Get
            Return Me.DataPoint1ForegroundBlueField
        End Get
        Set
            If ((Me.DataPoint1ForegroundBlueField.Equals(value) <> true)) Then
                Me.DataPoint1ForegroundBlueField = value
                Me.RaisePropertyChanged("DataPoint1ForegroundBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint1ForegroundGreen() As Integer
        Get
            Return Me.DataPoint1ForegroundGreenField
        End Get
        Set
            If ((Me.DataPoint1ForegroundGreenField.Equals(value) <> true)) Then
                Me.DataPoint1ForegroundGreenField = value
                Me.RaisePropertyChanged("DataPoint1ForegroundGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint1ForegroundRed() As Integer
        Get
            Return Me.DataPoint1ForegroundRedField
        End Get
        Set
            ' A data point's colour changes one channel per assignment. Setting red, green and
            ' blue raises three separate events, so a handler that runs after the red change still
            ' sees the old green and blue.
            If ((Me.DataPoint1ForegroundRedField.Equals(value) <> true)) Then
                Me.DataPoint1ForegroundRedField = value
                Me.RaisePropertyChanged("DataPoint1ForegroundRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint2ForegroundBlue() As Integer
        Get
            Return Me.DataPoint2ForegroundBlueField
        End Get
        Set
            If ((Me.DataPoint2ForegroundBlueField.Equals(value) <> true)) Then
                Me.DataPoint2ForegroundBlueField = value
                Me.RaisePropertyChanged("DataPoint2ForegroundBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint2ForegroundGreen() As Integer
        Get
            Return Me.DataPoint2ForegroundGreenField
        End Get
        Set
            If ((Me.DataPoint2ForegroundGreenField.Equals(value) <> true)) Then
                Me.DataPoint2ForegroundGreenField = value
                Me.RaisePropertyChanged("DataPoint2ForegroundGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint2ForegroundRed() As Integer
        Get
            Return Me.DataPoint2ForegroundRedField
        End Get
        Set
            If ((Me.DataPoint2ForegroundRedField.Equals(value) <> true)) Then
                Me.DataPoint2ForegroundRedField = value
                Me.RaisePropertyChanged("DataPoint2ForegroundRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint3ForegroundBlue() As Integer
        Get
            Return Me.DataPoint3ForegroundBlueField
        End Get
        Set
            If ((Me.DataPoint3ForegroundBlueField.Equals(value) <> true)) Then
                Me.DataPoint3ForegroundBlueField = value
                Me.RaisePropertyChanged("DataPoint3ForegroundBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint3ForegroundGreen() As Integer
        Get
            Return Me.DataPoint3ForegroundGreenField
        End Get
        Set
            ' The setters do not check one another. Whether the three channels of a data point
            ' form a sensible colour is left to whoever assigns them.
            If ((Me.DataPoint3ForegroundGreenField.Equals(value) <> true)) Then
                Me.DataPoint3ForegroundGreenField = value
                Me.RaisePropertyChanged("DataPoint3ForegroundGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint3ForegroundRed() As Integer
        Get
            Return Me.DataPoint3ForegroundRedField
        End Get
        Set
            If ((Me.DataPoint3ForegroundRedField.Equals(value) <> true)) Then
                Me.DataPoint3ForegroundRedField = value
                Me.RaisePropertyChanged("DataPoint3ForegroundRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint4ForegroundBlue() As Integer
        Get
            Return Me.DataPoint4ForegroundBlueField
        End Get
        Set
            If ((Me.DataPoint4ForegroundBlueField.Equals(value) <> true)) Then
                Me.DataPoint4ForegroundBlueField = value
                Me.RaisePropertyChanged("DataPoint4ForegroundBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint4ForegroundGreen() As Integer
        Get
            Return Me.DataPoint4ForegroundGreenField
        End Get
        Set
            If ((Me.DataPoint4ForegroundGreenField.Equals(value) <> true)) Then
                Me.DataPoint4ForegroundGreenField = value
                Me.RaisePropertyChanged("DataPoint4ForegroundGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint4ForegroundRed() As Integer
        Get
            Return Me.DataPoint4ForegroundRedField
        End Get
        Set
            If ((Me.DataPoint4ForegroundRedField.Equals(value) <> true)) Then
                ' No validation happens here. Assigning -1 or a value above any colour range is
                ' stored, and the event is raised like any other change.
                Me.DataPoint4ForegroundRedField = value
                Me.RaisePropertyChanged("DataPoint4ForegroundRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint5ForegroundBlue() As Integer
        Get
            Return Me.DataPoint5ForegroundBlueField
        End Get
        Set
            If ((Me.DataPoint5ForegroundBlueField.Equals(value) <> true)) Then
                Me.DataPoint5ForegroundBlueField = value
                Me.RaisePropertyChanged("DataPoint5ForegroundBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint5ForegroundGreen() As Integer
        Get
            Return Me.DataPoint5ForegroundGreenField
        End Get
        Set
            If ((Me.DataPoint5ForegroundGreenField.Equals(value) <> true)) Then
                Me.DataPoint5ForegroundGreenField = value
                Me.RaisePropertyChanged("DataPoint5ForegroundGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint5ForegroundRed() As Integer
        Get
            Return Me.DataPoint5ForegroundRedField
        End Get
        Set
            If ((Me.DataPoint5ForegroundRedField.Equals(value) <> true)) Then
                Me.DataPoint5ForegroundRedField = value
                Me.RaisePropertyChanged("DataPoint5ForegroundRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint6ForegroundBlue() As Integer
        Get
            Return Me.DataPoint6ForegroundBlueField
        End Get
        Set
            If ((Me.DataPoint6ForegroundBlueField.Equals(value) <> true)) Then
                Me.DataPoint6ForegroundBlueField = value
                Me.RaisePropertyChanged("DataPoint6ForegroundBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint6ForegroundGreen() As Integer
        Get
            Return Me.DataPoint6ForegroundGreenField
        End Get
        Set
            If ((Me.DataPoint6ForegroundGreenField.Equals(value) <> true)) Then
                Me.DataPoint6ForegroundGreenField = value
                Me.RaisePropertyChanged("DataPoint6ForegroundGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint6ForegroundRed() As Integer
        Get
            Return Me.DataPoint6ForegroundRedField
        End Get
        Set
            ' Setters take no lock and raise the event synchronously on the calling thread. A
            ' handler that updates user interface must therefore run on a thread where that is
            ' allowed.
            If ((Me.DataPoint6ForegroundRedField.Equals(value) <> true)) Then
                Me.DataPoint6ForegroundRedField = value
                Me.RaisePropertyChanged("DataPoint6ForegroundRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint7ForegroundBlue() As Integer
        Get
            Return Me.DataPoint7ForegroundBlueField
        End Get
        Set
            If ((Me.DataPoint7ForegroundBlueField.Equals(value) <> true)) Then
                Me.DataPoint7ForegroundBlueField = value
                Me.RaisePropertyChanged("DataPoint7ForegroundBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint7ForegroundGreen() As Integer
        Get
            Return Me.DataPoint7ForegroundGreenField
        End Get
        Set
            If ((Me.DataPoint7ForegroundGreenField.Equals(value) <> true)) Then
                Me.DataPoint7ForegroundGreenField = value
                Me.RaisePropertyChanged("DataPoint7ForegroundGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint7ForegroundRed() As Integer
        Get
            Return Me.DataPoint7ForegroundRedField
        End Get
        Set
            ' The event is raised after the store. If a handler throws, the exception leaves this
            ' setter, but the new value has already been kept.
            If ((Me.DataPoint7ForegroundRedField.Equals(value) <> true)) Then
                Me.DataPoint7ForegroundRedField = value
                Me.RaisePropertyChanged("DataPoint7ForegroundRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint8ForegroundBlue() As Integer
        Get
            Return Me.DataPoint8ForegroundBlueField
        End Get
        Set
            If ((Me.DataPoint8ForegroundBlueField.Equals(value) <> true)) Then
                Me.DataPoint8ForegroundBlueField = value
                Me.RaisePropertyChanged("DataPoint8ForegroundBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint8ForegroundGreen() As Integer
        Get
            Return Me.DataPoint8ForegroundGreenField
        End Get
        Set
            If ((Me.DataPoint8ForegroundGreenField.Equals(value) <> true)) Then
                Me.DataPoint8ForegroundGreenField = value
                Me.RaisePropertyChanged("DataPoint8ForegroundGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint8ForegroundRed() As Integer
        Get
            Return Me.DataPoint8ForegroundRedField
        End Get
        Set
            ' When the data contract serializer fills a new instance, it goes through these
            ' setters. A fresh object has no handler attached yet, so those assignments notify no
            ' one.
            If ((Me.DataPoint8ForegroundRedField.Equals(value) <> true)) Then
                Me.DataPoint8ForegroundRedField = value
                Me.RaisePropertyChanged("DataPoint8ForegroundRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint9ForegroundBlue() As Integer
        Get
            Return Me.DataPoint9ForegroundBlueField
        End Get
        Set
            If ((Me.DataPoint9ForegroundBlueField.Equals(value) <> true)) Then
                Me.DataPoint9ForegroundBlueField = value
                Me.RaisePropertyChanged("DataPoint9ForegroundBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint9ForegroundGreen() As Integer
        Get
            Return Me.DataPoint9ForegroundGreenField
        End Get
        Set
            If ((Me.DataPoint9ForegroundGreenField.Equals(value) <> true)) Then
                Me.DataPoint9ForegroundGreenField = value
                Me.RaisePropertyChanged("DataPoint9ForegroundGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DataPoint9ForegroundRed() As Integer
        Get
            Return Me.DataPoint9ForegroundRedField
        End Get
        Set
            If ((Me.DataPoint9ForegroundRedField.Equals(value) <> true)) Then
                Me.DataPoint9ForegroundRedField = value
                Me.RaisePropertyChanged("DataPoint9ForegroundRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DisplayOnSecondaryScreen() As Boolean
        Get
            Return Me.DisplayOnSecondaryScreenField
        End Get
        Set
            ' Boolean.Equals compares by value, so only a flip from False to True or back raises
            ' the event.
            If ((Me.DisplayOnSecondaryScreenField.Equals(value) <> true)) Then
                Me.DisplayOnSecondaryScreenField = value
                Me.RaisePropertyChanged("DisplayOnSecondaryScreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DropShadowBlue() As Integer
        Get
            Return Me.DropShadowBlueField
        End Get
        Set
            If ((Me.DropShadowBlueField.Equals(value) <> true)) Then
                Me.DropShadowBlueField = value
                Me.RaisePropertyChanged("DropShadowBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DropShadowGreen() As Integer
        Get
            Return Me.DropShadowGreenField
        End Get
        Set
            If ((Me.DropShadowGreenField.Equals(value) <> true)) Then
                Me.DropShadowGreenField = value
                Me.RaisePropertyChanged("DropShadowGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DropShadowOpacity() As Double
        Get
            Return Me.DropShadowOpacityField
        End Get
        Set
            ' Double.Equals treats NaN as equal to NaN, and 0.0 as equal to -0.0. Assigning NaN
            ' over NaN, or -0.0 over 0.0, is therefore ignored, and no event is raised.
            If ((Me.DropShadowOpacityField.Equals(value) <> true)) Then
                Me.DropShadowOpacityField = value
                Me.RaisePropertyChanged("DropShadowOpacity")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property DropShadowRed() As Integer
        Get
            Return Me.DropShadowRedField
        End Get
        Set
            If ((Me.DropShadowRedField.Equals(value) <> true)) Then
                Me.DropShadowRedField = value
                Me.RaisePropertyChanged("DropShadowRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ForegroundBlue() As Integer
        Get
            Return Me.ForegroundBlueField
        End Get
        Set
            ' These three channels form a triple separate from the numbered data-point triples.
            ' Changing them touches no DataPointN field and raises only its own event.
            If ((Me.ForegroundBlueField.Equals(value) <> true)) Then
                Me.ForegroundBlueField = value
                Me.RaisePropertyChanged("ForegroundBlue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ForegroundGreen() As Integer
        Get
            Return Me.ForegroundGreenField
        End Get
        Set
            If ((Me.ForegroundGreenField.Equals(value) <> true)) Then
                Me.ForegroundGreenField = value
                Me.RaisePropertyChanged("ForegroundGreen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ForegroundRed() As Integer
        Get
            Return Me.ForegroundRedField
        End Get
        Set
            If ((Me.ForegroundRedField.Equals(value) <> true)) Then
                Me.ForegroundRedField = value
                Me.RaisePropertyChanged("ForegroundRed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property GraphType() As Global.PollModels.AudienceView.GraphTypeEnumeration
        Get
            Return Me.GraphTypeField
        End Get
        Set
            ' The setter compares by value and does not check that the value is a defined member
            ' of the enumeration. A numeric value with no named member would be stored like any
            ' other.
            If ((Me.GraphTypeField.Equals(value) <> true)) Then
                Me.GraphTypeField = value
                Me.RaisePropertyChanged("GraphType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property HighlightAnswerOrdinals() As String
        Get
            Return Me.HighlightAnswerOrdinalsField
        End Get
        Set
            ' This text is compared by reference. A string rebuilt at run time, for example by
            ' concatenation, is a new instance, so it raises the event even when its text equals
            ' the old one.
            If (Object.ReferenceEquals(Me.HighlightAnswerOrdinalsField, value) <> true) Then
                Me.HighlightAnswerOrdinalsField = value
                Me.RaisePropertyChanged("HighlightAnswerOrdinals")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IdleStateMessage() As String
        Get
            Return Me.IdleStateMessageField
        End Get
        Set
            ' An assignment that passes the reference check replaces the message wholesale. There
            ' is no partial update, and each replacement raises exactly one event.
            If (Object.ReferenceEquals(Me.IdleStateMessageField, value) <> true) Then
                Me.IdleStateMessageField = value
                Me.RaisePropertyChanged("IdleStateMessage")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsResponseCounterVisible() As Boolean
        Get
            Return Me.IsResponseCounterVisibleField
        End Get
        Set
            ' Like every setter here, this one raises PropertyChanged only when the value actually
            ' differs. Bindings can rely on each event meaning a real change.
            If ((Me.IsResponseCounterVisibleField.Equals(value) <> true)) Then
                Me.IsResponseCounterVisibleField = value
                Me.RaisePropertyChanged("IsResponseCounterVisible")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property NonPollingMessageText() As String
        Get
            Return Me.NonPollingMessageTextField
        End Get
        Set
            ' Nothing is a valid value here and is stored as is. Consumers of
            ' NonPollingMessageText must handle it, since no empty-string substitution happens.
            If (Object.ReferenceEquals(Me.NonPollingMessageTextField, value) <> true) Then
                Me.NonPollingMessageTextField = value
                Me.RaisePropertyChanged("NonPollingMessageText")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property OpenStateMessage() As String
        Get
            Return Me.OpenStateMessageField
        End Get
        Set
            ' Reference comparison applies here as well. Two distinct string instances with the
            ' same characters count as a change.
            If (Object.ReferenceEquals(Me.OpenStateMessageField, value) <> true) Then
                Me.OpenStateMessageField = value
                Me.RaisePropertyChanged("OpenStateMessage")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ResponseSummaryViewType() As Global.PollModels.AudienceView.ResponseSummaryViewTypeEnumeration
        Get
            Return Me.ResponseSummaryViewTypeField
        End Get
        Set
            ' This is the last data member in ordinal order. A new member whose name sorts after
            ' ResponseSummaryViewType belongs below this block.
            If ((Me.ResponseSummaryViewTypeField.Equals(value) <> true)) Then
                Me.ResponseSummaryViewTypeField = value
                Me.RaisePropertyChanged("ResponseSummaryViewType")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Declaring the event with Implements lets anything that listens through
    ''' INotifyPropertyChanged, such as data binding, receive it under the interface.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' This is Protected, so a derived class can raise the event for properties of its own.
    ''' RaiseEvent does nothing when no handler is attached, so callers need no null check.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' A new PropertyChangedEventArgs is created on every call, and Me is passed as the sender.
        ' Handlers can then tell which instance changed when one handler serves several views.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
