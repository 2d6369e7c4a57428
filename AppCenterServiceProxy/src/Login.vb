' A bindable client-side login record that mirrors the service's Login contract and adds a
' display-string form of its state. Every setter raises PropertyChanged unconditionally. Setting
' LoginState also sets LoginStateToString, so a single state change produces two notifications.
' ToServiceLogin and LoadFromServiceLogin copy the seven shared members field by field between
' this class and the wire type, and wrap any failure in an exception that names the method.
Imports System.ComponentModel

<Serializable()> _
Public Class Login
    Implements INotifyPropertyChanged

    ' Property Changed Event
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
        Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises for every assignment, even when the value has not changed. This differs from the wire
    ''' type, which raises only on an actual change.
    ''' </summary>
    Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ' Properties

    Private _LoginKey As String
    Public Property LoginKey() As String
        Get
            Return _LoginKey
        End Get
        Set(ByVal value As String)

            _LoginKey = value
            OnPropertyChanged("LoginKey")

        End Set
    End Property

    ''' <summary>
    ''' A new client login starts as Requested, whereas a wire login with no state starts as
    ''' Unknown.
    ''' </summary>
    Private _LoginState As Global.AppCenterServiceProxy.AppCenterServiceReference.Login.LoginStateEnumeration = _
        AppCenterServiceReference.Login.LoginStateEnumeration.Requested
    Public Property LoginState() As Global.AppCenterServiceProxy.AppCenterServiceReference.Login.LoginStateEnumeration
        Get
            Return _LoginState
        End Get
        Set(ByVal value As Global.AppCenterServiceProxy.AppCenterServiceReference.Login.LoginStateEnumeration)

            ' The text form is refreshed after the state's own event is raised. Setting Denied
            ' therefore raises "LoginState" and then "LoginStateToString" with "Denied". A value
            ' outside the four cases leaves the old text in place.
            _LoginState = value
            OnPropertyChanged("LoginState")

            ' Update sisters value
            Select Case _LoginState
                Case AppCenterServiceReference.Login.LoginStateEnumeration.Unknown
                    LoginStateToString = "Unknown"
                Case AppCenterServiceReference.Login.LoginStateEnumeration.Requested
                    LoginStateToString = "Requested"
                Case AppCenterServiceReference.Login.LoginStateEnumeration.Confirmed
                    LoginStateToString = "Confirmed"
                Case AppCenterServiceReference.Login.LoginStateEnumeration.Denied
                    LoginStateToString = "Denied"
            End Select

        End Set
    End Property

    ''' <summary>
    ''' The default assignment of LoginState above does not go through the setter. This text
    ''' therefore stays Nothing until LoginState is set at least once.
    ''' </summary>
    Private _LoginStateToString As String
    Public Property LoginStateToString() As String
        Get
            Return _LoginStateToString
        End Get
        Set(ByVal value As String)

            _LoginStateToString = value
            OnPropertyChanged("LoginStateToString")

        End Set
    End Property

    ''' <summary>
    ''' The contact strings start as empty text. Loading from a wire login whose member was absent
    ''' replaces them with Nothing.
    ''' </summary>
    Private _EmailAddress As String = ""
    Public Property EmailAddress() As String
        Get
            Return _EmailAddress
        End Get
        Set(ByVal value As String)

            _EmailAddress = value
            OnPropertyChanged("EmailAddress")

        End Set
    End Property

    Private _LastName As String = ""
    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)

            _LastName = value
            OnPropertyChanged("LastName")

        End Set
    End Property

    Private _FirstName As String = ""
    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)

            _FirstName = value
            OnPropertyChanged("FirstName")

        End Set
    End Property

    Private _Company As String = ""
    Public Property Company() As String
        Get
            Return _Company
        End Get
        Set(ByVal value As String)

            _Company = value
            OnPropertyChanged("Company")

        End Set
    End Property

    Private _Phone As String = ""
    Public Property Phone() As String
        Get
            Return _Phone
        End Get
        Set(ByVal value As String)

            _Phone = value
            OnPropertyChanged("Phone")

        End Set
    End Property

    ' Services

    Public Function ToServiceLogin() As Global.AppCenterServiceProxy.AppCenterServiceReference.Login

        Try

            ' Builds a fresh wire object on every call. Later edits to either object do not affect
            ' the other, apart from sharing the immutable string instances.
            Dim sL As New AppCenterServiceReference.Login
            sL.LoginState = LoginState
            sL.LoginKey = LoginKey
            sL.EmailAddress = EmailAddress
            sL.LastName = LastName
            sL.FirstName = FirstName
            sL.Company = Company
            sL.Phone = Phone

            ToServiceLogin = sL

        Catch ex As Exception

            Throw New Exception("Unable to represent (client) Login as a (service) Login. [ToServiceLogin()] ", ex)

        End Try

    End Function

    Public Sub LoadFromServiceLogin(ServiceLogin As Global.AppCenterServiceProxy.AppCenterServiceReference.Login)

        Try

            ' A null argument is rejected here. The catch below then wraps it, so callers see the
            ' outer message with this one as the inner exception.
            If ServiceLogin Is Nothing Then
                Throw New Exception("Service Login is Nothing!")
            End If

            ' State is assigned first, which also refreshes LoginStateToString. If a later
            ' assignment failed, the members already copied would stay changed.
            LoginState = ServiceLogin.LoginState
            LoginKey = ServiceLogin.LoginKey
            EmailAddress = ServiceLogin.EmailAddress
            LastName = ServiceLogin.LastName
            FirstName = ServiceLogin.FirstName
            Company = ServiceLogin.Company
            Phone = ServiceLogin.Phone

        Catch ex As Exception

            ' The original exception is kept as InnerException, so the cause is not lost when
            ' rethrowing.
            Throw New Exception("Unable to load (client) Login from (service) Login. [LoadFromServiceLogin()] ", ex)

        End Try

    End Sub



End Class
