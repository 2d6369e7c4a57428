' Summarises a Subscription for listing: it copies the scalar fields and replaces the web app
' identifier list with a count and a space-joined name string, leaving out the password. Like
' Subscription, it is serializable and every setter raises PropertyChanged with its property name.
' The copying constructor takes a one-time snapshot, so later edits to the source Subscription or
' its list are not reflected here.
Imports System.ComponentModel

<Serializable()> _
Public Class SubscriptionHeader
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _SubscriptionKey As String
    Public Property SubscriptionKey() As String
        Get
            Return _SubscriptionKey
        End Get
        Set(ByVal value As String)
            _SubscriptionKey = value
            OnPropertyChanged("SubscriptionKey")
        End Set
    End Property

    Private _PrimaryEmail As String
    Public Property PrimaryEmail() As String
        Get
            Return _PrimaryEmail
        End Get
        Set(ByVal value As String)
            _PrimaryEmail = value
            OnPropertyChanged("PrimaryEmail")
        End Set
    End Property

    Private _ExpirationDate As Date
    Public Property ExpirationDate() As Date
        Get
            Return _ExpirationDate
        End Get
        Set(ByVal value As Date)
            _ExpirationDate = value
            OnPropertyChanged("ExpirationDate")
        End Set
    End Property

    Private _MaxSessions As Integer = 1
    Public Property MaxSessions() As Integer
        Get
            Return _MaxSessions
        End Get
        Set(ByVal value As Integer)
            _MaxSessions = value
            OnPropertyChanged("MaxSessions")
        End Set
    End Property

    Private _MaxWebParticipants As Integer = 0
    Public Property MaxWebParticipants() As Integer
        Get
            Return _MaxWebParticipants
        End Get
        Set(ByVal value As Integer)
            _MaxWebParticipants = value
            OnPropertyChanged("MaxWebParticipants")
        End Set
    End Property

    Private _WebAppIdentifiersCount As Integer = 0
    Public Property WebAppIdentifiersCount() As Integer
        Get
            Return _WebAppIdentifiersCount
        End Get
        Set(ByVal value As Integer)
            _WebAppIdentifiersCount = value
            OnPropertyChanged("WebAppIdentifiersCount")
        End Set
    End Property

    ''' <summary>
    ''' Starts as "" rather than Nothing so the constructor can append names to it directly.
    ''' </summary>
    Private _WebAppIdentifiersText As String = ""
    Public Property WebAppIdentifiersText() As String
        Get
            Return _WebAppIdentifiersText
        End Get
        Set(ByVal value As String)
            _WebAppIdentifiersText = value
            OnPropertyChanged("WebAppIdentifiersText")
        End Set
    End Property

    Private _Tag As String
    Public Property Tag() As String
        Get
            Return _Tag
        End Get
        Set(ByVal value As String)
            _Tag = value
            OnPropertyChanged("Tag")
        End Set
    End Property
    Private MetaDataWhenValueIsNothing As String = "#Nothing#"


    ''' <summary>
    ''' Leaves every field at its initializer: one session, zero participants, zero app count and
    ''' empty app text, with Nothing for the other strings and Date's default value for
    ''' ExpirationDate.
    ''' </summary>
    Public Sub New()

        Try
        Catch ex As Exception
            Throw New Exception("Unable to create new Subscription Header.", ex)
        End Try

    End Sub

    Public Sub New(ByVal TargetSubscription As Subscription)

        Try
            ' Each assignment goes through the property setter and so raises PropertyChanged,
            ' though no handler can be attached yet while the object is being constructed.
            SubscriptionKey = TargetSubscription.SubscriptionKey
            PrimaryEmail = TargetSubscription.PrimaryEmail
            ExpirationDate = TargetSubscription.ExpirationDate
            MaxSessions = TargetSubscription.MaxSessions
            MaxWebParticipants = TargetSubscription.MaxWebParticipants
            ' Count and text are set only when the list has items; otherwise they keep 0 and "".
            ' For apps A and B this gives count 2 and text "A B ", the same text
            ' Subscription.WebAppList would produce.
            If TargetSubscription.WebAppIdentifiers.Count > 0 Then
                WebAppIdentifiersCount = TargetSubscription.WebAppIdentifiers.Count
                For Each App As WebAppIdentifier In TargetSubscription.WebAppIdentifiers
                    WebAppIdentifiersText = WebAppIdentifiersText & App.WebAppIDName & " "
                Next
            End If
            Tag = TargetSubscription.Tag
        Catch ex As Exception
            Throw New Exception("Problem creating SubscriptionHeader from Subscription. [New()] ", ex)
        End Try

    End Sub

End Class
