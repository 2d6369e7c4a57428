' Holds one record of settings as bindable properties: ID, address, type, network addresses, RF
' power, key ID limits, hundred-block flags, port and match mode. Each notifying setter stores its
' value and then calls OnPropertyChanged with the property's name, so listeners such as data
' bindings can re-read it. The key ID limits, the five block flags and matchMode only store their
' value. Some backing members are public, so code can write them directly without raising any
' notification.
Imports System.ComponentModel

Public Class BaseInfo
    Implements INotifyPropertyChanged  'This is needed for INDICATING A CHANGE TO A STATE from one thing to another

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' This is public, so outside code can force a refresh for any name. It fires on every set,
    ''' even when the value is unchanged. RaiseEvent does nothing when no handler is attached.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub


    Private _BaseID As Long
    Public Property BaseID() As Long
        Get
            Return _BaseID
        End Get
        Set(value As Long)
            _BaseID = value
            OnPropertyChanged("BaseID")
        End Set
    End Property
    Private _BaseAddress As String
    Public Property BaseAddress() As String
        Get
            Return _BaseAddress
        End Get
        Set(value As String)
            _BaseAddress = value
            OnPropertyChanged("BaseAddress")
        End Set
    End Property
    Private _BaseType As String
    Public Property BaseType() As String
        Get
            Return _BaseType
        End Get
        Set(value As String)
            _BaseType = value
            OnPropertyChanged("BaseType")
        End Set
    End Property
    ''' <summary>
    ''' This is a public field that defaults to an all-zero dotted address. Writing it directly
    ''' instead of through IP raises no change event.
    ''' </summary>
    Public _IP As String = "0.0.0.0"
    Public Property IP() As String
        Get
            Return _IP
        End Get
        Set(value As String)
            _IP = value
            OnPropertyChanged("IP")
        End Set
    End Property
    Public _Subnet As String = "0.0.0.0"
    Public Property Subnet() As String
        Get
            Return _Subnet
        End Get
        Set(value As String)
            _Subnet = value
            OnPropertyChanged("Subnet")
        End Set
    End Property
    ''' <summary>
    ''' _Gateway is an auto-property with its own hidden field, and it raises nothing. Only the
    ''' Gateway setter notifies.
    ''' </summary>
    Public Property _Gateway As String = "0.0.0.0"
    Public Property Gateway() As String
        Get
            Return _Gateway
        End Get
        Set(value As String)
            _Gateway = value
            OnPropertyChanged("Gateway")
        End Set
    End Property
    ''' <summary>
    ''' This is a public field, so writes that bypass rfPower go unannounced.
    ''' </summary>
    Public _rfPower As Long
    Public Property rfPower() As Long
        Get
            Return _rfPower
        End Get
        Set(value As Long)
            _rfPower = value
            OnPropertyChanged("rfPower")
        End Set
    End Property
    ''' <summary>
    ''' There is no check on the order of the limits, so KeyIDMin may exceed KeyIDMax. Neither
    ''' setter notifies listeners.
    ''' </summary>
    Private _KeyIDMin As Long
    Public Property KeyIDMin() As Long
        Get
            Return _KeyIDMin
        End Get
        Set(value As Long)
            _KeyIDMin = value
        End Set
    End Property
    Private _KeyIDMax As Long
    Public Property KeyIDMax() As Long
        Get
            Return _KeyIDMax
        End Get
        Set(value As Long)
            _KeyIDMax = value
        End Set
    End Property
    ''' <summary>
    ''' These are five independent flags, one per block of a hundred from 1 to 500. Nothing keeps
    ''' them consistent with KeyIDMin or KeyIDMax.
    ''' </summary>
    Private _OneToHundred As Boolean
    Public Property OneToHundred() As Boolean
        Get
            Return _OneToHundred
        End Get
        Set(value As Boolean)
            _OneToHundred = value
        End Set
    End Property
    Private _HundredOneToTwoHundred As Boolean
    Public Property HundredOneToTwoHundred() As Boolean
        Get
            Return _HundredOneToTwoHundred
        End Get
        Set(value As Boolean)
            _HundredOneToTwoHundred = value
        End Set
    End Property
    Private _TwoHundredOneToThreeHundred As Boolean
    Public Property TwoHundredOneToThreeHundred() As Boolean
        Get
            Return _TwoHundredOneToThreeHundred
        End Get
        Set(value As Boolean)
            _TwoHundredOneToThreeHundred = value
        End Set
    End Property
    Private _ThreeHundredOneToFourHundred As Boolean
    Public Property ThreeHundredOneToFourHundred() As Boolean
        Get
            Return _ThreeHundredOneToFourHundred
        End Get
        Set(value As Boolean)
            _ThreeHundredOneToFourHundred = value
        End Set
    End Property
    Private _FourHundredOneToFiveHundred As Boolean
    Public Property FourHundredOneToFiveHundred() As Boolean
        Get
            Return _FourHundredOneToFiveHundred
        End Get
        Set(value As Boolean)
            _FourHundredOneToFiveHundred = value
        End Set
    End Property
    ''' <summary>
    ''' PortAddress is the plain public field, and the property below wraps it under the name
    ''' _PortAddress.
    ''' </summary>
    Public PortAddress As String

    Public Property _PortAddress As String
        Set(value As String)
            PortAddress = value
            ' The notified name is _PortAddress, so a binding must target _PortAddress, not
            ' PortAddress, to see updates.
            OnPropertyChanged("_PortAddress")
        End Set
        Get
            Return PortAddress
        End Get
    End Property
    Private _matchMode As String
    Public Property matchMode() As String
        Get
            Return _matchMode
        End Get
        Set(value As String)
            _matchMode = value
        End Set
    End Property

End Class
