''' <summary>
''' Records one keypad's response on one slide: keypad ID and serial number, slide ID, score, team,
''' response time and answer, each kept as a string, plus a list of Rank entries. Each property is a
''' plain get/set over its own backing field.
''' </summary>
Public Class ResponceSlide
    ''' <summary>
    ''' keypadID and keyPadSerialNumber are stored separately, so one response can carry both forms
    ''' of keypad identity.
    ''' </summary>
    Private _keypadID As String
    Public Property keypadID() As String
        Get
            Return _keypadID
        End Get

        Set(ByVal value As String)
            _keypadID = value
        End Set

    End Property

    Private _keyPadSerialNumber As String
    Public Property keyPadSerialNumber() As String
        Get
            Return _keyPadSerialNumber
        End Get

        Set(ByVal value As String)
            _keyPadSerialNumber = value
        End Set

    End Property

    Private _slideID As String
    Public Property slideID() As String
        Get
            Return _slideID
        End Get

        Set(ByVal value As String)
            _slideID = value
        End Set

    End Property

    ''' <summary>
    ''' Kept as text, so any arithmetic on scores or response times needs parsing first.
    ''' </summary>
    Private _score As String
    Public Property score() As String
        Get
            Return _score
        End Get

        Set(ByVal value As String)
            _score = value
        End Set

    End Property

    Private _team As String
    Public Property Team() As String
        Get
            Return _team
        End Get

        Set(ByVal value As String)
            _team = value
        End Set

    End Property

    Private _responseTime As String
    Public Property responseTime() As String
        Get
            Return _responseTime
        End Get

        Set(ByVal value As String)
            _responseTime = value
        End Set

    End Property

    Private _responseAnswer As String
    Public Property responseAnswer() As String
        Get
            Return _responseAnswer
        End Get

        Set(ByVal value As String)
            _responseAnswer = value
        End Set

    End Property

    ''' <summary>
    ''' Created with an empty list so entries can be added directly; the setter replaces the whole
    ''' list, and assigning Nothing makes later reads return Nothing.
    ''' </summary>
    Private _selectedOption As New List(Of Rank)()
    Public Property selectedOption() As List(Of Rank)
        Get
            Return _selectedOption
        End Get

        Set(ByVal value As List(Of Rank))
            _selectedOption = value
        End Set

    End Property
End Class
