''' <summary>
''' Wraps one board-style enum value and keeps a display name beside it: the ID setter, which the
''' constructor also runs, stores the value as an Integer and fills Name with its text, such as
''' "4x4" for _4x4.
''' </summary>
Public Class GameBoardStyle
    Private _ID As Integer
    Public Property ID() As GameBoardStyleEnumeration
        Get
            Return CType(_ID, GameBoardStyleEnumeration)
        End Get
        Set(ByVal value As GameBoardStyleEnumeration)
            _ID = CType(value, Integer)
            Select Case value
                Case GameBoardStyleEnumeration._3x3
                    _Name = "3x3"
                Case GameBoardStyleEnumeration._4x4
                    _Name = "4x4"
                Case GameBoardStyleEnumeration._5x5
                    _Name = "5x5"
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Implicit values 0, 1, 2 and 3, which _ID stores as Integer.
    ''' </summary>
    Enum GameBoardStyleEnumeration
        _3x3
        _4x4
        _5x5
        Linear
    End Enum

    Private _Name As String
    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Sub New(ByVal NewID As GameBoardStyleEnumeration)
        ' Goes through the ID property rather than _ID, so that Name is filled as well.
        ID = NewID
    End Sub
End Class
