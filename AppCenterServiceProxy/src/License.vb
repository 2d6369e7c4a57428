' Client-side copy of a license: key, state, expiration, credits, the base serial numbers it
' covers, the apps it enables and a free-text tag, all raising PropertyChanged when set.
' ToServiceLicense builds the service-reference License from this object, and
' LoadFromServiceLicense fills this object from one. BaseList and AppList rebuild their text from
' the two lists on every read. ContainsApp reports whether a given app is among the license's
' identifiers.
Imports System.ComponentModel
Imports AppCenterServiceProxy.AppCenterServiceReference.License

<Serializable()> _
Public Class License
    Implements INotifyPropertyChanged
    Private _LicenseKey As String
    ''' <summary>
    ''' LicenseStateEnumeration is the service reference's nested type. A new license starts
    ''' Deactivated, a state the export skips.
    ''' </summary>
    Private _LicenseState As LicenseStateEnumeration = LicenseStateEnumeration.Deactivated
    Private _ExpirationDate As DateTime
    Private _Credits As Integer
    Private _BaseSerialNumbers As New BindingList(Of String)
    Private _AppIdentifiers As New BindingList(Of AppIdentifier)
    Private _Tag As String
    Private _BaseList As String
    Private _AppList As String
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Public Property LicenseKey As String
        Set(ByVal value As String)
            _LicenseKey = value
            OnPropertyChanged("LicenseKey")
        End Set
        Get
            Return _LicenseKey
        End Get
    End Property
    Public Property LicenseState As LicenseStateEnumeration
        Set(ByVal value As LicenseStateEnumeration)
            _LicenseState = value
            OnPropertyChanged("LicenseState")
        End Set
        Get
            Return _LicenseState
        End Get
    End Property
    Public Property ExpirationDate As DateTime
        Set(ByVal value As DateTime)
            _ExpirationDate = value
            OnPropertyChanged("ExpirationDate")
        End Set
        Get
            Return _ExpirationDate
        End Get
    End Property
    Public Property Credits As Integer
        Set(ByVal value As Integer)
            _Credits = value
            OnPropertyChanged("Credits")
        End Set
        Get
            Return _Credits
        End Get
    End Property
    Public Property BaseSerialNumbers As BindingList(Of String)
        Set(ByVal value As BindingList(Of String))
            _BaseSerialNumbers = value
            OnPropertyChanged("BaseSerialNumbers")
        End Set
        Get
            Return _BaseSerialNumbers
        End Get
    End Property
    Public Property AppIdentifiers As BindingList(Of AppIdentifier)
        Set(ByVal value As BindingList(Of AppIdentifier))
            _AppIdentifiers = value
            OnPropertyChanged("AppIdentifiers")
        End Set
        Get
            Return _AppIdentifiers
        End Get
    End Property
    Public Property Tag As String 'used to store random info such as student's name (for teacher's convenience)
        Set(ByVal value As String)
            _Tag = value
            OnPropertyChanged("Tag")
        End Set
        Get
            Return _Tag
        End Get
    End Property
    Public Property BaseList As String 'derived from _BaseSerialNumbers, space-separated
        Set(ByVal value As String)
            _BaseList = value
            OnPropertyChanged("BaseList")
        End Set
        Get
            ' The stored value is reset on each read, so anything assigned through the setter is
            ' lost. For example, serials "A1" and "B2" give "A1 B2 " with a trailing space, and an
            ' empty list gives "".
            _BaseList = ""
            If BaseSerialNumbers.Count > 0 Then
                For Each TargetBaseSerialNumber In BaseSerialNumbers
                    _BaseList &= TargetBaseSerialNumber & " "
                Next
            End If
            Return _BaseList
        End Get
    End Property
    Public Property AppList As String 'derived from _AppIdentifiers, space-separated
        Set(ByVal value As String)
            _AppList = value
            OnPropertyChanged("AppList")
        End Set
        Get
            ' Built from each identifier's AppIDName, so apps set to EZEval_v1 and TownVote_v1
            ' read as "EZ-Eval_1 TownVote_1 ".
            _AppList = ""
            If AppIdentifiers.Count > 0 Then
                For Each TargetAppIdentifier In AppIdentifiers
                    _AppList &= TargetAppIdentifier.AppIDName & " "
                Next
            End If
            Return _AppList
        End Get
    End Property
    ''' <summary>
    ''' Copies key, state, expiration and credits, then each serial and each app's enum value, into
    ''' a new service object; Tag is not copied. Any failure is rethrown wrapped, with the original
    ''' as InnerException.
    ''' </summary>
    Public Function ToServiceLicense() As AppCenterServiceReference.License
        Try
            Dim Result As New AppCenterServiceReference.License
            Result.LicenseState = LicenseState
            Result.LicenseKey = LicenseKey
            Result.ExpirationDate = ExpirationDate
            Result.Credits = Credits
            For Each TargetBaseSerialNumber In BaseSerialNumbers
                Result.BaseSerialNumbers.Add(TargetBaseSerialNumber)
            Next
            ' App identifiers are cleared before filling, while serials are added to whatever the
            ' new object already holds.
            Result.AppIdentifiers.Clear()
            For Each TargetAppIdentifier In AppIdentifiers
                ' Only AppID is carried across; the display name is not sent.
                Dim ClientAppIdentifier As New AppCenterServiceReference.AppIdentifier
                ClientAppIdentifier.AppID = TargetAppIdentifier.AppID
                Result.AppIdentifiers.Add(ClientAppIdentifier)
            Next
            Return Result
        Catch InnerException As Exception
            Throw New Exception("Unable to represent (client) License as a (service) License. [ToServiceLicense()] " & "", InnerException)
        End Try
    End Function
    ''' <summary>
    ''' Assigns through the properties, so each field raises PropertyChanged. If an exception
    ''' interrupts, fields already set keep their new values and the error is rethrown wrapped.
    ''' </summary>
    Public Sub LoadFromServiceLicense(ByVal ServiceLicense As AppCenterServiceReference.License)
        Try
            LicenseKey = ServiceLicense.LicenseKey
            LicenseState = ServiceLicense.LicenseState
            ExpirationDate = ServiceLicense.ExpirationDate
            Credits = ServiceLicense.Credits
            Tag = ServiceLicense.Tag
            ' Serials are appended to the current list without clearing it, so loading twice into
            ' the same object repeats them, whereas the app list below is replaced.
            For Each TargetBaseSerialNumber In ServiceLicense.BaseSerialNumbers
                BaseSerialNumbers.Add(TargetBaseSerialNumber)
            Next
            AppIdentifiers.Clear()
            For Each TargetAppIdentifier In ServiceLicense.AppIdentifiers
                Dim ClientAppIdentifier As New AppIdentifier
                ' Setting AppID through the property also fills AppIDName, which AppList reads.
                ClientAppIdentifier.AppID = TargetAppIdentifier.AppID
                AppIdentifiers.Add(ClientAppIdentifier)
            Next
        Catch InnerException As Exception
            Throw New Exception("Problem encountered reading license from service. [LoadFromServiceLicense()] ", InnerException)
        End Try
        'this doesn't seem optimal
    End Sub
    ''' <summary>
    ''' Scans every identifier without stopping early and returns True if any matches. A Nothing
    ''' list gives False.
    ''' </summary>
    Public Function ContainsApp(ByVal TargetAppID As AppIdentifier.AppIDEnumeration) As Boolean
        Dim Result As Boolean = False
        Try
            If Not IsNothing(AppIdentifiers) Then
                For Each TargetAppIdentifier In AppIdentifiers
                    If TargetAppIdentifier.AppID = TargetAppID Then
                        Result = True
                    End If
                Next
            End If
        Catch InnerException As Exception
            Throw New Exception("Problem encountered locating app in license. [ContainsApp()] ", InnerException)
        End Try
        Return Result
    End Function
End Class
