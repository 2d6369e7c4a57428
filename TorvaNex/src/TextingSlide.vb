''' <summary>
''' Groups the text messages received for one texting slide under its ordinal and title. The setter
''' keeps the list reference it is given, so adding to that list later changes what the slide holds.
''' Common_Functions walks the list of every slide to gather the distinct keypad serial numbers that
''' sent texts.
''' </summary>
Public Class TextingSlide

    Private _TextingSlideOrdinal As Integer
    Public Property TextingSlideOrdinal As Integer

        Get
            Return _TextingSlideOrdinal
        End Get

        Set(ByVal value As Integer)
            _TextingSlideOrdinal = value
        End Set

    End Property

    Private _Title As String
    Public Property Title As String

        Get
            Return _Title
        End Get

        Set(ByVal value As String)
            _Title = value
        End Set

    End Property

    ''' <summary>
    ''' This may be Nothing. GetListOfTextingSlideKeypadSerialNumbers skips such slides instead of
    ''' failing.
    ''' </summary>
    Private _lstOFTextingSlideText As List(Of TextingResponse)
    Public Property LstOFTextingSlideText As List(Of TextingResponse)

        Get
            Return _lstOFTextingSlideText
        End Get

        Set(ByVal value As List(Of TextingResponse))
            _lstOFTextingSlideText = value
        End Set

    End Property

End Class
