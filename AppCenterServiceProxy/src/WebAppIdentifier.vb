' Follows the same pattern as AppIdentifier, for web applications. Setting WebAppID stores the
' enum, raises its change, then fills WebAppIDName through its property, which raises a second
' change.
Imports System.ComponentModel

<Serializable()> _
Public Class WebAppIdentifier
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Set by hand to the two enum members, Unknown included; it must be updated if the enum
    ''' changes.
    ''' </summary>
    Public WebAppIDEnumerationCount As Integer = 2
    Private _WebAppID As WebAppIDEnumeration = WebAppIDEnumeration.Unknown
    ''' <summary>
    ''' Starts as "?" because Unknown has no case in the lookup.
    ''' </summary>
    Private _WebAppIDName As String = WebAppIDEnumerationToString(WebAppIDEnumeration.Unknown)
    Public Enum WebAppIDEnumeration
        Unknown
        WebPollIt_v1
    End Enum
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Public Property WebAppID As WebAppIDEnumeration
        Set(ByVal value As WebAppIDEnumeration)
            _WebAppID = value
            OnPropertyChanged("WebAppID")
            WebAppIDName = WebAppIDEnumerationToString(_WebAppID)
        End Set
        Get
            Return _WebAppID
        End Get
    End Property
    Public Property WebAppIDName As String
        Set(ByVal value As String)
            _WebAppIDName = value
            OnPropertyChanged("WebAppIDName")
        End Set
        Get
            Return _WebAppIDName
        End Get
    End Property
    ''' <summary>
    ''' Only WebPollIt_v1 has a name, "Web-PollIt.1"; every other value returns "?".
    ''' </summary>
    Public Function WebAppIDEnumerationToString(ByVal TargetWebAppID As WebAppIDEnumeration) As String
        Dim Result As String = "?"
        Select Case TargetWebAppID
        Case WebAppIDEnumeration.WebPollIt_v1
            Result = "Web-PollIt.1"
        End Select
        Return Result
    End Function
End Class
