Public Interface IExportManager

    ''' <summary>
    ''' No member has an explicit value, so members number from zero in order. Reordering or
    ''' inserting a member changes any stored or cast value.
    ''' </summary>
    Enum ExportTypeEnumeration

        ResultsByQuestion
        DataFiltering
        CompareResponses
        GradedResults
        AllData
        Texting
        Timeline
        Voting
        Custom

    End Enum

    ''' <summary>
    ''' Numbered from zero in order, like the other enums here, so reordering changes the underlying
    ''' values.
    ''' </summary>
    Enum ExportFileTypeEnumeration

        Docx
        Xlsx
        Csv
        Html
        PPTX
        PDF
        Excel = Xlsx

    End Enum

    Enum ExportFileOrientationEnumeration

        Horizontal
        Vertical
        Portrait = Vertical
        Landscape = Horizontal

    End Enum

    ''' <summary>
    ''' Instantiates the SlideResult and Initializes list of questions and answers needed to generate the dataset.
    ''' </summary>
    Sub Initialize(exportType As ExportTypeEnumeration)

    ''' <summary>
    ''' This sub is used to set the export file type.
    ''' </summary>
    Sub SetExportFileType(exportFileType As ExportFileTypeEnumeration)

    ''' <summary>
    ''' This sub is used to explain how the data will be represented on a slide: horizontally or vertically.
    ''' </summary>
    Sub SetExportFileOrientation(exportFileOrientation As ExportFileOrientationEnumeration)

    ''' <summary>
    ''' This is used to set the presentation name.
    ''' </summary>
    Sub SetPresentationName(presentationName As String)

    ''' <summary>
    ''' This is used to set the poll start date time and time.
    ''' </summary>
    Sub SetPollStartedDateTime(pollStartedTime As DateTime)

    ''' <summary>
    ''' Meta data is a string that represents the CSV from each slide's MetaData object.
    ''' </summary>
    Sub SetMetaData(metaData As String)

    ''' <summary>
    ''' Omitted optional arguments take these defaults. result_status defaults to the text "none",
    ''' not an empty string, and the flags default to False.
    ''' </summary>
    Sub SetQuestion(questionOrdinal As Integer, questionText As String, Optional ByVal videoLengthInSeconds As UInteger = 0, Optional ByVal isVotingTopic As Boolean = False, Optional ByVal isAnonymous As Boolean = False, Optional ByVal motion As String = "", Optional ByVal second As String = "", Optional ByVal notes As String = "", Optional ByVal result_status As String = "none", Optional ByVal Count3rdAnswerVote As Boolean = False)

    Sub SetAnswerText(questionOrdinal As Integer, answerOrdinal As Integer, answerText As String)

    Sub SetAnswerIsCorrect(questionOrdinal As Integer, answerOrdinal As Integer, isCorrect As Boolean)

    Sub SetAnswerPoints(questionOrdinal As Integer, answerOrdinal As Integer, answerPoints As Integer)

    ''' <summary>
    ''' The details list is optional and defaults to Nothing, so callers without per-response
    ''' details can omit it.
    ''' </summary>
    Sub SetAnswerKeypadSerialNumbers(questionOrdinal As Integer, answerOrdinal As Integer, filterKeypadSerialNumber As List(Of String), Optional ByVal responseSpecificDetails As List(Of ResponseSpecificDetail) = Nothing)

    Sub SetFilterText(filterOrdinal As Integer, filterText As String)

    Sub SetFilterKeypadSerialNumbers(filterOrdinal As Integer, filterKeypadSerialNumber As List(Of String))

    Sub ClearFilters()

    Sub SetTextingSlideTitle(textingSlideOrdinal As Integer, title As String)

    Sub SetTextingSlideText(textingSlideOrdinal As Integer, keypadSerialNumber As String, textDateTime As DateTime, text As String)

    ''' <summary>
    ''' Weight is Decimal, so fractional weights are allowed.
    ''' </summary>
    Sub SetParticipant(participantOrdinal As Integer, keypadSerialNumber As String, Weight As Decimal)

    Sub SetParticipantDescriptorValue(participantOrdinal As Integer, targetKeyValuePair As KeyValuePair(Of String, String))

    Sub Export()

End Interface
