''' <summary>
''' Holds five independent Boolean flags, one for each block of one hundred from 1–100 up to
''' 401–500, and each can be read or written on its own. Nothing ties them together, so any number
''' of them may be True at once.
''' </summary>
Public Class PollingGroup

    ''' <summary>
    ''' All five flags start False, so a new instance reports every range as False until a setter
    ''' runs.
    ''' </summary>
    Private _OneToHundred As Boolean = False
    Private _HundredOneToTwoHundred As Boolean = False
    Private _TwoHundredOneToThreeHundred As Boolean = False
    Private _ThreeHundredOneToFourHundred As Boolean = False
    Private _FourHundredOneToFiveHundred As Boolean = False

    Public Property OneToHundred() As Boolean
        Get
            Return _OneToHundred
        End Get
        Set(ByVal value As Boolean)
            _OneToHundred = value
        End Set
    End Property

    Public Property HundredOneToTwoHundred() As Boolean
        Get
            Return _HundredOneToTwoHundred
        End Get
        Set(ByVal value As Boolean)
            _HundredOneToTwoHundred = value
        End Set
    End Property

    Public Property TwoHundredOneToThreeHundred() As Boolean
        Get
            Return _TwoHundredOneToThreeHundred
        End Get
        Set(ByVal value As Boolean)
            _TwoHundredOneToThreeHundred = value
        End Set
    End Property

    Public Property ThreeHundredOneToFourHundred() As Boolean
        Get
            Return _ThreeHundredOneToFourHundred
        End Get
        Set(ByVal value As Boolean)
            ' The differently cased Value names the same parameter, because Visual Basic
            ' identifiers are case-insensitive.
            _ThreeHundredOneToFourHundred = Value
        End Set
    End Property

    Public Property FourHundredOneToFiveHundred() As Boolean
        Get
            Return _FourHundredOneToFiveHundred
        End Get
        Set(ByVal value As Boolean)
            _FourHundredOneToFiveHundred = value
        End Set
    End Property

End Class
