' Client-side record of one logged event: which app, the license and login keys, when it was
' recorded, the event type and action, and a free-form payload. Every property stores its value
' and raises PropertyChanged with its own name, so the record can be bound directly to UI
' controls. No property validates its input or derives anything from another property.
Imports System.ComponentModel
Imports AppCenterServiceProxy.AppCenterServiceReference.EventLogEntry

<Serializable()> _
Public Class EventLogEntry
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Stores only the enum value; unlike AppIdentifier, no display name is kept alongside it.
    ''' </summary>
    Private _AppID As AppIdentifier.AppIDEnumeration = AppIdentifier.AppIDEnumeration.Unknown
    Private _LicenseKey As String = "000000"
    Private _LoginKey As String = "000000"
    ''' <summary>
    ''' Evaluated when the instance is constructed, so an entry created now and filled in later
    ''' still carries its creation time from the local clock unless RecordedDateTime is set.
    ''' </summary>
    Private _RecordedDateTime As DateTime = Now
    ''' <summary>
    ''' EventTypeEnumeration and EventActionEnumeration are the types nested in the service
    ''' reference's EventLogEntry class, brought into scope by the import above. A new entry
    ''' defaults to App and AppInstall until these are set.
    ''' </summary>
    Private _EventType As EventTypeEnumeration = EventTypeEnumeration.App
    Private _EventAction As EventActionEnumeration = EventActionEnumeration.AppInstall
    Private _EventPayload As String = ""
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Public Property AppID As AppIdentifier.AppIDEnumeration
        Set(ByVal value As AppIdentifier.AppIDEnumeration)
            _AppID = value
            OnPropertyChanged("AppID")
        End Set
        Get
            Return _AppID
        End Get
    End Property
    Public Property LicenseKey As String
        Set(ByVal value As String)
            _LicenseKey = value
            OnPropertyChanged("LicenseKey")
        End Set
        Get
            Return _LicenseKey
        End Get
    End Property
    Public Property LoginKey As String
        Set(ByVal value As String)
            _LoginKey = value
            OnPropertyChanged("LoginKey")
        End Set
        Get
            Return _LoginKey
        End Get
    End Property
    Public Property RecordedDateTime As DateTime
        Set(ByVal value As DateTime)
            _RecordedDateTime = value
            OnPropertyChanged("RecordedDateTime")
        End Set
        Get
            Return _RecordedDateTime
        End Get
    End Property
    Public Property EventType As EventTypeEnumeration
        Set(ByVal value As EventTypeEnumeration)
            _EventType = value
            OnPropertyChanged("EventType")
        End Set
        Get
            Return _EventType
        End Get
    End Property
    Public Property EventAction As EventActionEnumeration
        Set(ByVal value As EventActionEnumeration)
            _EventAction = value
            OnPropertyChanged("EventAction")
        End Set
        Get
            Return _EventAction
        End Get
    End Property
    Public Property EventPayload As String
        Set(ByVal value As String)
            _EventPayload = value
            OnPropertyChanged("EventPayload")
        End Set
        Get
            Return _EventPayload
        End Get
    End Property
End Class
