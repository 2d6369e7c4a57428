' Produces three random offsets for one item whenever its maximum is set, and exposes them as
' bindable properties. Assigning WayPointMax, which the constructor does with 100, reseeds the
' generator, draws a sign and recomputes WayPoint0 to WayPoint2, each of which raises its own
' PropertyChanged.
Imports System.ComponentModel

''' <summary>
''' This class models the information needed to create the ticker-tape visuals
''' </summary>
Public Class ShuffleItem : Implements INotifyPropertyChanged

#Region "--- INotifyPropertyChanged Members ---"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

#Region "--- PROPERTY: WayPoint[n] ---"

    ' PROPERTY: WayPointMax
    Private _WayPointMax As Double = 0
    Public Property WayPointMax() As Double
        Get
            Return _WayPointMax
        End Get
        Set(ByVal Value As Double)
            _WayPointMax = Value
            OnPropertyChanged("WayPointMax")

            ' Now.Millisecond is 0 to 999, so Rnd always gets a non-negative argument: a positive
            ' one returns the next value in the sequence, and 0 repeats the previous value.
            Randomize(Now.Millisecond)
            Dim RandomFloat As Double = Rnd(Now.Millisecond)
            Dim MultiplyFactor As Integer = 1
            If RandomFloat < 0.5 Then
                MultiplyFactor = 1
            Else
                MultiplyFactor = -1
            End If
            ' Rnd returns a value in [0, 1), so with a maximum of 100 and a sign of +1, WayPoint0
            ' falls in [0, 50), WayPoint1 in (-100, 0] and WayPoint2 in [0, 100). A sign of -1
            ' mirrors all three, which keeps WayPoint1 on the opposite side from the other two.
            WayPoint0 = (WayPointMax / 2) * Rnd(Now.Millisecond) * MultiplyFactor
            WayPoint1 = (-WayPointMax) * Rnd(Now.Millisecond) * MultiplyFactor
            WayPoint2 = (WayPointMax) * Rnd(Now.Millisecond) * MultiplyFactor

        End Set
    End Property

    ' PROPERTY: WayPoint0
    Private _WayPoint0 As Double = 0
    Public Property WayPoint0() As Double
        Get
            Return _WayPoint0
        End Get
        Set(ByVal Value As Double)
            _WayPoint0 = Value
            OnPropertyChanged("WayPoint0")
        End Set
    End Property

    ' PROPERTY: WayPoint1
    Private _WayPoint1 As Double = 0
    Public Property WayPoint1() As Double
        Get
            Return _WayPoint1
        End Get
        Set(ByVal Value As Double)
            _WayPoint1 = Value
            OnPropertyChanged("WayPoint1")
        End Set
    End Property

    ' PROPERTY: WayPoint2
    Private _WayPoint2 As Double = 0
    Public Property WayPoint2() As Double
        Get
            Return _WayPoint2
        End Get
        Set(ByVal Value As Double)
            _WayPoint2 = Value
            OnPropertyChanged("WayPoint2")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Default-Contructor sets up the maximum way point, which randomizes the way points
    ''' </summary>
    Public Sub New()

        ' WayPointMax
        WayPointMax = 100

    End Sub

End Class
