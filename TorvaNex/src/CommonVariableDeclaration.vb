''' <summary>
''' Keeps the program-wide state that Common_Functions queries: lists of answers, response slides,
''' questions, texting slides, participants and filters, plus layout and label settings. Each list
''' is created once when the module is first used. Code that fills a list and code that reads it
''' therefore work on the same instance unless a field is reassigned.
''' </summary>
Module CommonVariableDeclaration
    Public APPLICATION_NAME As String = "EZ-VOTE-EXPORTMANAGER"

    Public ExcelReportLayout As String

    Public IsCurrentElectionSlide As String = String.Empty

    Public lstAnswers As New List(Of Answer)
    Public currentquestionAnswers As New List(Of Answer)
    Public lstResponseSlide As New List(Of ResponseSlide)
    Public lstQuestions As New List(Of Question)
    Public descriptorsList As New List(Of String)
    Public lstTextingSlide As New List(Of TextingSlide)
    Public lstParticipant As New List(Of Participant)
    Public lstDiscriptor As New List(Of Discriptor)
    Public lstFilter As New List(Of Filter)

    Public NumberOfResponsesInteger As Integer

    Public ImagesPathString As String = String.Empty

    Public disableTagDescriptor As Boolean = False
    Public officeVersion As String = String.Empty
    Public KeypadSNLabel As String = "Keypad Serial Number"
    Public WeightLabel As String = "Weighted Response"
    Public lstVotingRule As New List(Of VotingRule)
    Public topicVotingRule As New VotingRule
    Public votingReportSetting As New VotingReportSettings

End Module
