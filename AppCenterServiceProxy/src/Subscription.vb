' Holds one subscription's data as a serializable, bindable object: key, email, password,
' expiration date, session and web-participant limits, a tag, a list of web app identifiers and
' three pending counters. Every property setter stores its value and then raises PropertyChanged
' with the property's name, so bound views refresh after each assignment. WebAppList is derived on
' read from the identifier list, and ToString gives a one-line summary; SubscriptionHeader builds
' its flattened copy from these same properties.
Imports System.ComponentModel

<Serializable()> _
Public Class Subscription
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged with the given name; with no handlers attached the RaiseEvent does
    ''' nothing. The string each setter passes must match its property name exactly, or bound
    ''' controls listening for that name will not refresh.
    ''' </summary>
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

    Private _Password As String
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
            OnPropertyChanged("Password")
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

    ''' <summary>
    ''' A new Subscription allows one session and zero web participants until these setters are
    ''' called.
    ''' </summary>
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

    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so Count and For Each in WebAppList, ToString
    ''' and SubscriptionHeader work on a fresh object. Adding or removing items changes the list
    ''' itself and does not raise this class's PropertyChanged; only assigning a whole new list
    ''' through the setter does.
    ''' </summary>
    Private _WebAppIdentifiers As New BindingList(Of WebAppIdentifier)
    Public Property WebAppIdentifiers() As BindingList(Of WebAppIdentifier)
        Get
            Return _WebAppIdentifiers
        End Get
        Set(ByVal value As BindingList(Of WebAppIdentifier))
            _WebAppIdentifiers = value
            OnPropertyChanged("WebAppIdentifiers")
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

    Private _WebAppList As String
    Public Property WebAppList() As String 'Collapses array of WebAppIdentifier objects into a string, to ease interaction with views.
        Get
            ' Rebuilt on every read from WebAppIdentifiers, overwriting whatever the setter
            ' stored. Each name is followed by one space, so apps named A and B give "A B "; an
            ' empty list gives "".
            _WebAppList = ""
            If WebAppIdentifiers.Count > 0 Then
                Dim App As WebAppIdentifier
                For Each App In WebAppIdentifiers
                    _WebAppList = _WebAppList & App.WebAppIDName & " "
                Next
            End If
            Return _WebAppList
        End Get
        Set(ByVal value As String)
            _WebAppList = value
            OnPropertyChanged("WebAppList")
        End Set
    End Property

    ''' <summary>
    ''' The three pending counters start at zero and are kept apart from ExpirationDate, MaxSessions
    ''' and MaxWebParticipants; nothing here adds them to those values.
    ''' </summary>
    Private _PendingAdditionalYears As Integer = 0
    Public Property PendingAdditionalYears() As Integer
        Get
            Return _PendingAdditionalYears
        End Get
        Set(ByVal value As Integer)
            _PendingAdditionalYears = value
            OnPropertyChanged("PendingAdditionalYears")
        End Set
    End Property

    Private _PendingAdditionalMaxSessions As Integer = 0
    Public Property PendingAdditionalMaxSessions() As Integer
        Get
            Return _PendingAdditionalMaxSessions
        End Get
        Set(ByVal value As Integer)
            _PendingAdditionalMaxSessions = value
            OnPropertyChanged("PendingAdditionalMaxSessions")
        End Set
    End Property

    Private _PendingAdditionalMaxWebParticipants As Integer = 0
    Public Property PendingAdditionalMaxWebParticipants() As Integer
        Get
            Return _PendingAdditionalMaxWebParticipants
        End Get
        Set(ByVal value As Integer)
            _PendingAdditionalMaxWebParticipants = value
            OnPropertyChanged("PendingAdditionalMaxWebParticipants")
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' For key K1, tag T and apps A and B this builds "Subscription: [K1] <date>, Sessions=1,
        ' Participants=0, (T), A, B". The date uses Visual Basic's default Date-to-String
        ' conversion, a Nothing key or tag is concatenated as empty text, and PrimaryEmail and
        ' Password are left out.
        Dim ReturnString As String = "Subscription: "
        ReturnString = ReturnString & "[" & SubscriptionKey & "]"
        ReturnString = ReturnString & " " & ExpirationDate
        ReturnString = ReturnString & ", Sessions=" & MaxSessions
        ReturnString = ReturnString & ", Participants=" & MaxWebParticipants
        ReturnString = ReturnString & ", (" & Tag & ")"
        ' Unlike WebAppList, each name here is preceded by a comma and space, so there is no
        ' trailing separator.
        For Each App As WebAppIdentifier In WebAppIdentifiers
            ReturnString = ReturnString & ", " & App.WebAppIDName
        Next
        ReturnString = ReturnString & ""
        Return ReturnString
    End Function
End Class
