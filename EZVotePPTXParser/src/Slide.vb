''' <summary>
''' Describes one slide by its ordinal, a string-keyed tag dictionary and flags for video and audio
''' content; these default to 0, an empty dictionary and False.
''' </summary>
Public Class Slide
    Private _slideOrdinal As Integer = 0
    Public Property SlideOrdinal() As Integer
        Get
            Return _slideOrdinal
        End Get

        Set(ByVal value As Integer)
            _slideOrdinal = value
        End Set

    End Property

    ''' <summary>
    ''' With the default comparer, keys are case-sensitive, and calling Add with a key already
    ''' present throws; the setter swaps in a different dictionary rather than merging.
    ''' </summary>
    Private _slideTags As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public Property SlideTags() As Dictionary(Of String, String)
        Get
            Return _slideTags
        End Get

        Set(ByVal value As Dictionary(Of String, String))
            _slideTags = value
        End Set

    End Property
    Private _IsVideoSlide As Boolean = False
    Public Property IsVideoSlide() As Boolean
        Get
            Return _IsVideoSlide
        End Get

        Set(ByVal value As Boolean)
            _IsVideoSlide = value
        End Set

    End Property
    Private _IsAudioSlide As Boolean = False
    Public Property IsAudioSlide() As Boolean
        Get
            Return _IsAudioSlide
        End Get
        Set(ByVal value As Boolean)
            _IsAudioSlide = value
        End Set

    End Property

End Class
