Imports System.Windows.Media
''' <summary>
''' Represents the rank, response answer ordinal, weight, and the number of responses for
''' a particular answer during the ranking process.
''' </summary>
Public Structure Rank
    ''' <summary>
    ''' Rank is a value type, so reading one out of a List or array gives a copy. A changed
    ''' field must be written back or the change is lost. A new Rank starts with all three
    ''' fields at zero. This field holds the answer ordinal that the response chose, numbered
    ''' the same way as the answerOrdinal arguments on the interface below.
    ''' </summary>
    Public responseAnswer As Integer
    ''' <summary>
    ''' For ranked questions, the interface remarks on Slide_GetAnswerPoints give an answer's
    ''' points as Question.Weight * Answer.Points. For example, a weight of 3 and answer points
    ''' of 2 award 6 points for that answer.
    ''' </summary>
    Public weight As Integer
    ''' <summary>
    ''' This is a count of responses, so any value read from a parser should be zero or more.
    ''' Nothing in the structure enforces that.
    ''' </summary>
    Public numOfResponses As Integer
End Structure

''' <summary>
''' Every member is a Function that takes plain values and returns a result. Slides, answers,
''' filters, teams, comparison items and bullet or item levels are all passed as Integer
''' ordinals. Keypads are identified by serial number strings rather than by ordinal.
''' Slide_GetSlideType returns text instead of an enum, so callers must match the exact strings
''' listed on that member, and an added slide type cannot be checked at compile time.
''' Score_GetTeamColors returns System.Windows.Media.Color, so both implementers and callers
''' need a reference to WPF PresentationCore. Participant descriptor values are looked up by
''' keypad serial number and descriptor name, and the names come from
''' ParticipantList_GetDescriptorNames. Several members share the same slide ordinal argument,
''' so an implementation must resolve a given ordinal the same way on every call.
''' </summary>
Public Interface IEZVoteParser
    ''' <summary>
    ''' Gets the name of the PowerPoint file (presentation).
    ''' </summary>
    ''' <returns>The name of the PowerPoint file.</returns>
    Function Presentation_GetPresentationName() As String


    ''' <summary>
    ''' Get the number of slides in the presentation, not counting any "drawing area" slides.
    ''' </summary>
    ''' <returns>The number of slides in the presentation, not counting any "drawing area" slides.</returns>
    Function Presentation_GetSlideCount() As Integer

    ''' <summary>
    ''' Gets the question text of a question slide as shown in the PowerPoint slide (EZVote question slide).
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <returns>Question text</returns>
    Function Slide_GetQuestionText(ByVal slideOrdinal As Integer) As String

    ''' <summary>
    ''' Gets the number of possible answers for the EZVote question slide.
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <returns>Number of answers belonging to the question</returns>
    ''' <remarks>This number doesn't have any relation with whether the answers are correct or not.</remarks>
    Function Slide_GetAnswerCount(ByVal slideOrdinal As Integer) As Integer

    ''' <summary>
    ''' Gets the answer text for the corresponding answer number in the question answers.
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <param name="answerOrdinal">Answer number in the EZVote question slide answers</param>
    ''' <returns>Answer's text  for the requested answer's ordinal</returns>
    Function Slide_GetAnswerText(ByVal slideOrdinal As Integer, ByVal answerOrdinal As Integer) As String

    ''' <summary>
    ''' Gets the number of points awarded for the answer.
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <param name="answerOrdinal">Answer number in the EZVote question slide answers</param>
    ''' <returns>Number of points awarded for choosing this answer</returns>
    ''' <remarks>For ranked questions, this is the FACTOR by which to multiply the QUESTION WEIGHT to
    ''' determine the points awarded for this answer (ie, Question.Weight * Answer.Points)
    ''' </remarks>
    Function Slide_GetAnswerPoints(ByVal slideOrdinal As Integer, ByVal answerOrdinal As Integer) As Integer

    ''' <summary>
    ''' Returns the number of responses to the given question slide.
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <returns>Number of responses that have been gathered for this question slide.</returns>
    Function Response_GetResponseCount(ByVal slideOrdinal As Integer) As Integer

    ''' <summary>
    ''' Gets list of keypad ids who responded with this answer.
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <param name="answerOrdinal">Answer number in the EZVote question slide answers</param>
    ''' <returns>List of selected keypad ids</returns>
    Function Response_GetKeypadSerialNumbers(ByVal slideOrdinal As Integer, ByVal answerOrdinal As Integer) As List(Of String)

    ''' <summary>
    ''' Returns whether or Not this answer ordinal For the selected slide is a correct response
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <param name="answerOrdinal">Answer number in the EZVote question slide answers</param>
    ''' <returns>Returns True If this answer ordinal For the selected slide is a correct response
    ''' according to the slide settings In PowerPoint.</returns>
    Function Slide_GetAnswerIsCorrect(ByVal slideOrdinal As Integer, ByVal answerOrdinal As Integer) As Boolean

    ''' <summary>
    ''' Determines if the given slide ordinal is a video slide (ie, the slide contains
    ''' no more than 1 audio and/or 1 video file, and no other slide elements have been
    ''' added to the slide)
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <returns>True If the slide is a video slide; False otherwise.</returns>
    Function Slide_IsVideoSlide(ByVal slideOrdinal As Integer) As Boolean

    ''' <summary>
    ''' Determines if the given slide ordinal is an audio slide.
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <returns>True If the slide is an audio slide; False otherwise.</returns>
    Function Slide_IsAudioSlide(ByVal slideOrdinal As Integer) As Boolean

    ''' <summary>
    ''' Determines what type of slide the ordinal represents.
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <returns>"Question", "LoginRequired", "MultipleQuestionWithNewLogin", "MultipleQuestion", "ResetAtSlide",
    ''' "Goto", "Refresh", "EndSession", "Disabled", "EZVote Slide", "Audio", "Video", "SeatingChart",
    ''' "NextSurvey".</returns>
    Function Slide_GetSlideType(ByVal slideOrdinal As Integer) As String

    ''' <summary>
    ''' Determines whether or not to display "a", "b", "c" bullet characters (options: "a", "b", "c" when
    ''' True; "1", "2", "3" when False)
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck.</param>
    ''' <returns>True Or False</returns>
    Function Slide_IsAlphaBullets(ByVal slideOrdinal As Integer) As Boolean

    ''' <summary>
    ''' Gets the number of bullets related to the bullet level.
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <param name="bulletLevel">Text section level. [0] for Main Text, [1] for Bullet1, [2] for Bullet2</param>
    ''' <returns>Bullet count for that level of bullets</returns>
    Function Slide_GetSlideBulletCount(ByVal slideOrdinal As Integer, ByVal bulletLevel As Integer) As Integer

    ''' <summary>
    ''' Returns the bullet-text for the selected EZVote viz slide's bullet ordinal and level.
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck </param>
    ''' <param name="bulletLevel">Text section level. [0] for Main Text, [1] for Bullet1, [2] for Bullet2</param>
    ''' <param name="bulletOrdinal">Slide bullet element number</param>
    ''' <returns>string Text in the selected bullet</returns>
    Function Slide_GetSlideBulletText(ByVal slideOrdinal As Integer, ByVal bulletLevel As Integer, ByVal bulletOrdinal As Integer) As String

    ''' <summary>
    ''' Gets the title text of the slide
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <returns>Title text string</returns>
    Function Slide_GetSlideTitleText(ByVal slideOrdinal As Integer) As String

    ''' <summary>
    ''' Gets the Dorravo Slide Id
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <returns> DorravoSlideId as string</returns>
    Function Slide_GetDorravoSlideID(ByVal slideOrdinal As Integer) As String

    ''' <summary>
    ''' Gets the items basically text elements in the slide
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <param name="itemLevel">Level of the items to collect</param>
    ''' <param name="itemOrdinal">Ordinal of the item requested</param>
    ''' <returns>Item text as string</returns>
    Function Slide_GetItemText(ByVal slideOrdinal As Integer, ByVal itemLevel As Integer, ByVal itemOrdinal As Integer) As String

    ''' <summary>
    ''' Finds the number of items in the text section of the slide
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <param name="bulletLevel">Text section level. [0] for Main Text, [1] for Bullet1, [2] for Bullet2</param>
    ''' <returns> The number of items in the scoring section of the slide</returns>
    Function Slide_GetItemsCount(ByVal slideOrdinal As Integer, ByVal bulletLevel As Integer) As Integer

    ''' <summary>
    ''' Gets the title text for the EZVote viz slide
    ''' </summary>
    ''' <param name="slideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <returns>string Title text in the EZVote viz slide</returns>
    Function Slide_GetTitleText(ByVal slideOrdinal As Integer) As String

    ''' <summary>
    ''' Gets the slide numbers that satisfy the selected DataFilter options
    ''' </summary>
    ''' <param name="TargetSlideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <param name="FilterOrdinal">Filter number in data filter configuration</param>
    ''' <returns>Ordinal values of the slides</returns>
    Function Filter_GetFilterBySlideOrdinal(ByVal TargetSlideOrdinal As Integer, ByVal FilterOrdinal As Integer) As Integer

    ''' <summary>
    ''' Gets the slide numbers of the answers that satisfy the selected DataFilter options
    ''' </summary>
    ''' <param name="TargetSlideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <param name="FilterOrdinal">Filter number in data filter configuration</param>
    ''' <returns>Ordinal values of the answers</returns>
    Function Filter_GetFilterByAnswerOrdinal(ByVal TargetSlideOrdinal As Integer, ByVal FilterOrdinal As Integer) As Integer

    ''' <summary>
    ''' Gets the slide numbers to filter
    ''' </summary>
    ''' <param name="FilterSlideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <returns> Ordinal values of the slides</returns>
    Function Filter_GetFilteredSlideOrdinal(ByVal FilterSlideOrdinal As Integer) As Integer

    ''' <summary>
    ''' Gets the slide size information of the EZVote slide
    ''' </summary>
    ''' <returns>Returns the slide size information as string</returns>
    Function Slide_GetSlideSize() As String

    ''' <summary>
    '''  Extracts the EZVote document slide properties
    ''' </summary>
    ''' <param name="PropertyName">Name of the document property</param>
    ''' <returns> Returns the value of the propertyName string</returns>
    Function GetDocumentProperty(ByVal PropertyName As String) As String

    ''' <summary>
    '''  Extracts ScoringType
    ''' </summary>
    ''' <returns>string list </returns>
    Function Score_GetScoringType() As String

    ''' <summary>
    ''' Gets the slide ordinal of the response slide for the requested slide
    ''' </summary>
    ''' <param name="TargetSlideOrdinal">Slide number in the PowerPoint deck</param>
    ''' <returns> string is slide Ordinal values</returns>
    Function Response_GetResponseSourceSlideOrdinal(ByVal TargetSlideOrdinal As Integer) As Integer

    ''' <summary>
    '''  Gets the team assignment type
    ''' </summary>
    ''' <returns>returns the team assignment type  </returns>
    Function Score_GetTeamAssignmentType() As String

    ''' <summary>
    ''' Gets the team names
    ''' </summary>
    ''' <returns> returns the team names</returns>
    Function Score_GetTeamNames() As List(Of String)

    ''' <summary>
    ''' Gets the team colors
    ''' </summary>
    ''' <returns>returns the color identifier names like Blue,Red etc. </returns>
    Function Score_GetTeamColors() As List(Of Color)

    ''' <summary>
    ''' Get decimal places for scoring
    ''' </summary>
    ''' <returns>decimal places number integer value</returns>
    Function Score_GetScoringDecimalPlaces() As Integer

    ''' <summary>
    ''' Gets the Team's Question Ordinal
    ''' </summary>
    ''' <returns>Slide order number of the question for collecting team info</returns>
    Function Score_GetTeamQuestionOrdinal() As Integer

    ''' <summary>
    ''' Gets the keypad serial numbers of a team
    ''' </summary>
    ''' <param name="TeamOrdinal">Team ordinal value</param>
    ''' <returns>List of keypad serial numbers assigned to a team</returns>
    Function Score_GetTeamKeypadSerialNumbers(ByVal TeamOrdinal As Integer) As List(Of String)

    ''' <summary>
    ''' Gets the response slide ordinal from a compare slide
    ''' </summary>
    ''' <param name="ComparisonSlideOrdinal">Compare slide number</param>
    ''' <param name="CompareItemOrdinal">The item ordinal for the slide type GoTo or ResetAtSlide </param>
    ''' <returns>Slide number in the PowerPoint deck</returns>
    Function Compare_GetCompareResponsesSlideOrdinal(ByVal ComparisonSlideOrdinal As Integer, ByVal CompareItemOrdinal As Integer) As Integer

    ''' <summary>
    ''' Gets the free response data
    ''' </summary>
    ''' <param name="SlideOrdinal">Response slide number</param>
    ''' <returns>List of the free response texts</returns>
    Function Texts_GetTexts(ByVal SlideOrdinal As Integer) As List(Of String)

    ''' <summary>
    ''' Gets the serial numbers that submitted the free response data
    ''' </summary>
    ''' <param name="SlideOrdinal">Response slide number</param>
    ''' <returns>List of keypad serial numbers</returns>
    Function Texts_GetKeypadSerialNumbers(ByVal SlideOrdinal As Integer) As List(Of String)

    ''' <summary>
    ''' Gets the date time data
    ''' </summary>
    ''' <param name="SlideOrdinal">Response slide number</param>
    ''' <returns>List of date time data</returns>
    Function Texts_GetDateTimes(ByVal SlideOrdinal As Integer) As List(Of Date)

    ''' <summary>
    ''' Gets the list of keypad serial numbers
    ''' </summary>
    ''' <returns>List of serial numbers</returns>
    Function ParticipantList_GetSerialNumbers() As List(Of String)

    ''' <summary>
    ''' Gets the descriptor names
    ''' </summary>
    ''' <returns>List of descriptors</returns>
    Function ParticipantList_GetDescriptorNames() As List(Of String)

    ''' <summary>
    ''' Gets the descriptor value for a keypad serial number
    ''' </summary>
    ''' <param name="KeypadSerialNumber">Keypad serial number</param>
    ''' <param name="DescriptorName">Name of the descriptor</param>
    ''' <returns>Value of the descriptor</returns>
    Function ParticipantList_GetDescriptorValue(ByVal KeypadSerialNumber As String, ByVal DescriptorName As String) As String


End Interface
