' Carries the same summary fields as Session, with the same defaults: key, name, template flag,
' polling flag and most recent poll ordinal. It holds none of Session's slide, filter or poll
' lists. Each setter stores its value and then raises PropertyChanged, and ToString builds a
' name-and-key label for display.
Imports System.ComponentModel

<Serializable()>
Public Class SessionHeader
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Call this function any time you finish changing the value
    ''' of a property.
    ''' </summary>
    ''' <param name="PropertyName">Model property to flag as changed.</param>
    ''' <remarks></remarks>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _SessionKey As String = String.Empty
    Public Property SessionKey() As String
        Get
            Return _SessionKey
        End Get
        Set(ByVal value As String)
            _SessionKey = value
            OnPropertyChanged("SessionKey")
        End Set
    End Property

    ''' <summary>
    ''' New headers count as template sessions until this is set to False, as Session does.
    ''' </summary>
    Private _IsTemplateSession As Boolean = True
    Public Property IsTemplateSession() As Boolean
        Get
            Return _IsTemplateSession
        End Get
        Set(ByVal value As Boolean)
            _IsTemplateSession = value
            OnPropertyChanged("IsTemplateSession")
        End Set
    End Property

    Private _SessionName As String = String.Empty
    Public Property SessionName() As String
        Get
            Return _SessionName
        End Get
        Set(ByVal value As String)
            _SessionName = value
            OnPropertyChanged("SessionName")
        End Set
    End Property

    Private _IsPolling As Boolean
    Public Property IsPolling() As Boolean
        Get
            Return _IsPolling
        End Get
        Set(ByVal value As Boolean)
            _IsPolling = value
            OnPropertyChanged("IsPolling")
        End Set
    End Property

    Private _MostRecentPollOrdinal As Integer
    Public Property MostRecentPollOrdinal() As Integer
        Get
            Return _MostRecentPollOrdinal
        End Get
        Set(ByVal value As Integer)
            _MostRecentPollOrdinal = value
            OnPropertyChanged("MostRecentPollOrdinal")
        End Set
    End Property
    ''' <summary>
    ''' List controls with no display member show this text; name "Demo" and key "K1" give "Demo
    ''' (K1)", and the empty defaults give " ()".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return SessionName & " (" & SessionKey & ")"
    End Function
    ''' <summary>
    ''' The event's delegate field is not serialized, so subscribers are not written out with the
    ''' header.
    ''' </summary>
    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
