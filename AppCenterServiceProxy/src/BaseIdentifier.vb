' Holds a base's serial number and family, keeping the family as both an enum value and a display
' name, and raises PropertyChanged on every set. Assigning BaseFamilyID stores it, raises its
' change, then fills BaseFamilyIDName from BaseFamilyIDEnumerationToString, raising a second
' change. The serial number is independent of both and starts as Nothing.
Imports System.ComponentModel

<Serializable()> _
Public Class BaseIdentifier
    Implements INotifyPropertyChanged
    Private _BaseSerialNumber As String
    ''' <summary>
    ''' Maintained by hand to match the three enum members, Unknown included; it must be updated if
    ''' the enum changes.
    ''' </summary>
    Public BaseFamilyIDEnumerationCount As Integer = 3
    Private _BaseFamilyID As BaseFamilyIDEnumeration = BaseFamilyIDEnumeration.Unknown
    ''' <summary>
    ''' Starts as "?" because the lookup has no case for Unknown.
    ''' </summary>
    Private _BaseFamilyIDName As String = BaseFamilyIDEnumerationToString(BaseFamilyIDEnumeration.Unknown)
    Public Enum BaseFamilyIDEnumeration
        Unknown
        Welvadex
        TorteNix
    End Enum
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Public Property BaseSerialNumber As String
        Set(ByVal value As String)
            _BaseSerialNumber = value
            OnPropertyChanged("BaseSerialNumber")
        End Set
        Get
            Return _BaseSerialNumber
        End Get
    End Property
    Public Property BaseFamilyID As BaseFamilyIDEnumeration
        Set(ByVal value As BaseFamilyIDEnumeration)
            _BaseFamilyID = value
            OnPropertyChanged("BaseFamilyID")
            BaseFamilyIDName = BaseFamilyIDEnumerationToString(_BaseFamilyID)
        End Set
        Get
            Return _BaseFamilyID
        End Get
    End Property
    Public Property BaseFamilyIDName As String
        Set(ByVal value As String)
            _BaseFamilyIDName = value
            OnPropertyChanged("BaseFamilyIDName")
        End Set
        Get
            Return _BaseFamilyIDName
        End Get
    End Property
    ''' <summary>
    ''' Welvadex and TorteNix map to their own names; Unknown falls through to "?".
    ''' </summary>
    Public Function BaseFamilyIDEnumerationToString(ByVal TargetBaseFamilyID As BaseFamilyIDEnumeration) As String
        Dim Result As String = "?"
        Select Case TargetBaseFamilyID
        Case BaseFamilyIDEnumeration.Welvadex
            Result = "Welvadex"
        Case BaseFamilyIDEnumeration.TorteNix
            Result = "TorteNix"
        End Select
        Return Result
    End Function
End Class
