' Holds one keypad's status for data binding: its ID, battery voltage, signal strength, two
' warning flags and whether a response has arrived. Setting KeypadID, BatteryVoltage,
' SignalStrength or IsResponseReceived raises PropertyChanged with that property's name, so bound
' views refresh. All state lives in private backing fields read and written through the
' properties.
Imports System.ComponentModel

Public Class Keypad
    Implements INotifyPropertyChanged

    Private _KeypadID As String
    Public Property KeypadID() As String
        Get
            Return _KeypadID
        End Get
        Set(value As String)
            _KeypadID = value
            NotifyPropertyChanged("KeypadID")
        End Set
    End Property

    ''' <summary>
    ''' Voltage and signal are kept as text, starting at "0" rather than Nothing.
    ''' </summary>
    Private _BatteryVoltage As String = "0"
    Public Property BatteryVoltage() As String
        Get
            Return _BatteryVoltage
        End Get
        Set(value As String)
            _BatteryVoltage = value
            NotifyPropertyChanged("BatteryVoltage")
        End Set
    End Property

    Private _SignalStrength As String = "0"
    Public Property SignalStrength As String
        Get
            Return _SignalStrength
        End Get
        Set(value As String)
            _SignalStrength = value
            NotifyPropertyChanged("SignalStrength")
        End Set
    End Property

    Private _BatteryWarning As Boolean = False
    Public Property BatteryWarning() As Boolean
        Get
            Return _BatteryWarning
        End Get
        Set(value As Boolean)
            _BatteryWarning = value
        End Set
    End Property

    Private _SignalWarning As Boolean = False
    Public Property SignalWarning() As Boolean
        Get
            Return _SignalWarning
        End Get
        Set(value As Boolean)
            _SignalWarning = value
        End Set
    End Property


    Private _IsResponseReceived As Boolean = False
    Public Property IsResponseReceived As Boolean
        Get
            Return _IsResponseReceived
        End Get
        Set(value As Boolean)
            _IsResponseReceived = value
            NotifyPropertyChanged("IsResponseReceived")
        End Set
    End Property


    ''' <summary>
    ''' Each notifying setter raises this after storing its new value.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every caller passes the property name explicitly; if one left it out, CallerMemberName would
    ''' fill in the calling member's name instead.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<System.Runtime.CompilerServices.CallerMemberNameAttribute()> Optional ByVal PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

End Class
