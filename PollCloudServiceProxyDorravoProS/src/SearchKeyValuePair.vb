Imports System.ComponentModel
Imports System.Runtime.Serialization

''' <summary>
''' A named value sessions are searched by, as the service's data contract. Name and Namespace must match the service's contract.
''' </summary>
<System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="SearchKeyValuePair", [Namespace]:="http://schemas.datacontract.org/2004/07/DorravoCloudServiceWebRo"& _ 
    "le")>  _
Public Class SearchKeyValuePair
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Holds members from incoming service data that this class does not declare, so they go back
    ''' out on the next send instead of being lost. NonSerialized keeps binary serialization from
    ''' writing it.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets binary deserialization accept a stream that lacks this field, leaving it
    ''' at False.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsRequiredField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MustUseSearchKeyPossibleValuesField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SearchKeyField As String
    
    ''' <summary>
    ''' Stays Nothing until a caller or the deserializer assigns a list.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SearchKeyPossibleValuesField As System.ComponentModel.BindingList(Of SearchKeyPossibleValue)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SearchValueField As String
    
    ''' <summary>
    ''' The enum is nested in a PollModels type, so an unset value is the enum's zero member.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SearchValueDataTypeField As Global.PollModels.SearchKeyValuePair.SearchValueDataTypeEnumeration
    
    ''' <summary>
    ''' Browsable(False) hides this property from designers and property grids.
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
    ''' With no Name given, the contract member name is the property name, which the service's
    ''' contract must match.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property IsRequired() As Boolean
        Get
            Return Me.IsRequiredField
        End Get
        Set
            ' The event fires only on a real change, so assigning the current value again raises
            ' nothing.
            If ((Me.IsRequiredField.Equals(value) <> true)) Then
                Me.IsRequiredField = value
                Me.RaisePropertyChanged("IsRequired")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MustUseSearchKeyPossibleValues() As Boolean
        Get
            Return Me.MustUseSearchKeyPossibleValuesField
        End Get
        Set
            If ((Me.MustUseSearchKeyPossibleValuesField.Equals(value) <> true)) Then
                Me.MustUseSearchKeyPossibleValuesField = value
                Me.RaisePropertyChanged("MustUseSearchKeyPossibleValues")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SearchKey() As String
        Get
            Return Me.SearchKeyField
        End Get
        Set
            ' Strings are compared by reference, so a new string with the same text still counts
            ' as a change and raises the event.
            If (Object.ReferenceEquals(Me.SearchKeyField, value) <> true) Then
                Me.SearchKeyField = value
                Me.RaisePropertyChanged("SearchKey")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SearchKeyPossibleValues() As System.ComponentModel.BindingList(Of SearchKeyPossibleValue)
        Get
            Return Me.SearchKeyPossibleValuesField
        End Get
        Set
            ' Only replacing the list raises PropertyChanged. Adding or removing items in the
            ' existing list does not go through this setter.
            If (Object.ReferenceEquals(Me.SearchKeyPossibleValuesField, value) <> true) Then
                Me.SearchKeyPossibleValuesField = value
                Me.RaisePropertyChanged("SearchKeyPossibleValues")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SearchValue() As String
        Get
            Return Me.SearchValueField
        End Get
        Set
            If (Object.ReferenceEquals(Me.SearchValueField, value) <> true) Then
                Me.SearchValueField = value
                Me.RaisePropertyChanged("SearchValue")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property SearchValueDataType() As Global.PollModels.SearchKeyValuePair.SearchValueDataTypeEnumeration
        Get
            Return Me.SearchValueDataTypeField
        End Get
        Set
            ' Enum values are compared by value, so only a different member raises the event.
            If ((Me.SearchValueDataTypeField.Equals(value) <> true)) Then
                Me.SearchValueDataTypeField = value
                Me.RaisePropertyChanged("SearchValueDataType")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Handlers get the property name, so one handler can serve every property of an instance.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' Runs after the field has already been updated, so handlers read the new value. When no
        ' handler is attached, RaiseEvent does nothing.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
