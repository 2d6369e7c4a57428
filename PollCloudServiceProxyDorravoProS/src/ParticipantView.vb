' Holds a background image address and four message strings exchanged with a remote service by
' data-contract serialization, one private backing field per public property. Each setter stores a
' new value and then calls RaisePropertyChanged, so bound views can refresh. ExtensionData keeps
' members the contract does not declare, so they survive a read-then-write round trip instead of
' being dropped.
Imports System.ComponentModel
Imports System.Runtime.Serialization


<System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="ParticipantView", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRo"& _ 
    "le")>  _
Public Class ParticipantView
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Excluded from formatter-based serialization under SerializableAttribute; the data-contract
    ''' serializer fills it through IExtensibleDataObject instead.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets formatter deserialization accept a stream that lacks this field, leaving
    ''' it Nothing rather than failing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private BackgroundImageURLField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ClosedStateMessageField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IdleStateMessageField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private OpenStateMessageField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ParticipantMessageField As String
    
    ''' <summary>
    ''' Hidden from designer property grids, since it is not a user-facing setting.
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
    Public Property BackgroundImageURL() As String
        Get
            Return Me.BackgroundImageURLField
        End Get
        Set
            ' The check is by reference, not by value: setting a distinct string instance with
            ' equal text still stores it and raises the event, while setting the same instance, or
            ' Nothing over Nothing, does neither.
            If (Object.ReferenceEquals(Me.BackgroundImageURLField, value) <> true) Then
                Me.BackgroundImageURLField = value
                Me.RaisePropertyChanged("BackgroundImageURL")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ClosedStateMessage() As String
        Get
            Return Me.ClosedStateMessageField
        End Get
        Set
            ' Same reference-based change rule as BackgroundImageURL.
            If (Object.ReferenceEquals(Me.ClosedStateMessageField, value) <> true) Then
                Me.ClosedStateMessageField = value
                Me.RaisePropertyChanged("ClosedStateMessage")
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
    Public Property ParticipantMessage() As String
        Get
            Return Me.ParticipantMessageField
        End Get
        Set
            ' Same reference-based change rule; the name passed must match the property name so
            ' listeners can tell which property changed.
            If (Object.ReferenceEquals(Me.ParticipantMessageField, value) <> true) Then
                Me.ParticipantMessageField = value
                Me.RaisePropertyChanged("ParticipantMessage")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Raises the event synchronously on the thread running the setter; with no subscribers
    ''' RaiseEvent does nothing. Protected, so derived classes can announce their own properties.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
