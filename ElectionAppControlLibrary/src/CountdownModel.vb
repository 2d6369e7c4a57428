''' <summary>
''' Holds a countdown as separate hours, minutes and seconds, plus an enabled flag stored as an
''' Integer rather than a Boolean; the constructor sets all four to 0. The setters store values as
''' given, with no range checks and no change notifications, so bound views do not refresh when a
''' value changes.
''' </summary>
Public Class CountdownModel
    Private _Hours As Integer
    Private _Minutes As Integer
    Private _Seconds As Integer
    Private _IsEnabled As Integer

    Public Sub New()
        Me.Hours = 0
        Me.Minutes = 0
        Me.Seconds = 0
        Me.IsEnabled = 0
    End Sub
    Public Property Hours As Integer
        Get
            Return _Hours
        End Get
        Set(ByVal value As Integer)
            _Hours = value
        End Set
    End Property

    Public Property Minutes As Integer
        Get
            Return _Minutes
        End Get
        Set(ByVal value As Integer)
            _Minutes = value
        End Set
    End Property

    Public Property Seconds As Integer
        Get
            Return _Seconds
        End Get
        Set(ByVal value As Integer)
            _Seconds = value
        End Set
    End Property

    Public Property IsEnabled As Integer
        Get
            Return _IsEnabled
        End Get
        Set(ByVal value As Integer)
            _IsEnabled = value
        End Set
    End Property

End Class
