''' <summary>
''' Gathers the parsed results of one presentation as public lists of the record types, plus a
''' slide-type lookup and two string settings. Every collection is created at construction, so
''' callers can add to it straight away without null checks.
''' </summary>
Public Class InMemoryData
    Public lstAnswers As List(Of Answer) = New List(Of Answer)
    Public lstReponceSlide As List(Of ResponceSlide) = New List(Of ResponceSlide)
    Public lstGeneratorsSlide As List(Of GeneratorsSlide) = New List(Of GeneratorsSlide)
    Public lstPresentationSetting As List(Of PresentationSetting) = New List(Of PresentationSetting)

    Public lstSlideSetting As List(Of SlideSetting) = New List(Of SlideSetting)
    Public lstQuestions As List(Of Question) = New List(Of Question)
    ''' <summary>
    ''' lstSlides holds plain integers and lstSlidesObj holds Slide objects; nothing in this class
    ''' keeps the two in step.
    ''' </summary>
    Public lstSlides As List(Of Integer) = New List(Of Integer)
    Public lstSlidesObj As List(Of Slide) = New List(Of Slide)
    Public lstParticipentListData As List(Of ParticipantData) = New List(Of ParticipantData)
    Public lstTeams As List(Of String) = New List(Of String)
    Public presentationType As String = String.Empty
    Public slideSize As String = String.Empty
    ''' <summary>
    ''' Keyed by integer; calling Add with a key already present throws.
    ''' </summary>
    Public slideTypes As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
End Class
