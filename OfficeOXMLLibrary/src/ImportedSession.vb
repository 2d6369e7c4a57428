' Builds a quiz-style session model from a PowerPoint file: question groups that hold one question
' per slide, each with its answers, plus the source file name, a timestamped session name and a
' default background image path. There are two import paths. ImportSessionFromPowerPoint walks the
' sections loaded by PowerPointDocument and, for the QA_Trivia type only, turns each section into
' a group, reading correctness and points from adorner text. ImportSessionFromPowerPoint2013 first
' renders every slide to JPG files, then reads the slides through an external parser into one
' generic group. ImportedSessionType must be set before either import, because both branch on it.
' Groups are appended to ImportedQuestionGroups and never cleared, and every lookup method
' searches that list.
Imports System.ComponentModel
Imports System.IO
Imports CloudVotePathsLocator
Imports PPTXConvertor.ConvertorEnums

Public Class ImportedSession
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Each property setter stores its value first and then calls this, so a bound view that
    ''' re-reads the property on the event already sees the new value.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Selects which import branch runs. ImportSessionFromPowerPoint acts only on QA_Trivia, while
    ''' ImportSessionFromPowerPoint2013 acts on QA_Trivia, AttendeeResponseSession,
    ''' QuestionsAndAnswers and Category. For any other value, no groups are added.
    ''' </summary>
    Public Enum ImportedSessionTypeEnumeration
        QA_Presentation
        QA_Trivia
        QA_Millionaire
        QA_Evaluation
        Monitor_Timeline
        Monitor_Grid
        AttendeeResponseSession
        QuestionsAndAnswers
        Category
    End Enum
    Public Enum BackgroundTypeEnumeration
        DefaultBackground
        InactiveSlideBackground
        IndividualLeaderboardBackground
        TeamLeaderboardBackground
    End Enum

    Private _ImportedSessionType As ImportedSessionTypeEnumeration
    ''' <summary>
    ''' Starts as an empty BindingList, so additions made by the load methods raise ListChanged for
    ''' bound views. Replacing the whole list through the property raises PropertyChanged instead.
    ''' </summary>
    Private _ImportedQuestionGroups As New BindingList(Of ImportedQuestionGroup)
    Private _DefaultBackgroundImageFileFullPathName As String
    Private _ImportFolderName As String
    Private _ImportFileName As String
    Private _ResponseSummaryPerQuestionTemplateFilePath As String
    Private _ImportedSessionName As String

    Public Property ImportedSessionType As ImportedSessionTypeEnumeration
        Get
            Return _ImportedSessionType
        End Get
        Set(value As ImportedSessionTypeEnumeration)
            _ImportedSessionType = value
            OnPropertyChanged("ImportedSessionType")
        End Set
    End Property
    Public Property ImportedQuestionGroups As BindingList(Of ImportedQuestionGroup)
        Get
            Return _ImportedQuestionGroups
        End Get
        Set(value As BindingList(Of ImportedQuestionGroup))
            _ImportedQuestionGroups = value
            OnPropertyChanged("ImportedQuestionGroups")
        End Set
    End Property
    Public Property DefaultBackgroundImageFileFullPathName As String
        Get
            Return _DefaultBackgroundImageFileFullPathName
        End Get
        Set(value As String)
            _DefaultBackgroundImageFileFullPathName = value
            OnPropertyChanged("DefaultBackgroundImageFileFullPathName")
        End Set
    End Property
    Public Property ImportFolderName As String
        Get
            Return _ImportFolderName
        End Get
        Set(value As String)
            _ImportFolderName = value
            OnPropertyChanged("ImportFolderName")
            ' Passes the folder on to the owned PowerPointDocument, so later loads through that
            ' document see the same folder as this session.
            MyPowerPointDocument.ImportFolderName = _ImportFolderName
        End Set
    End Property
    Public Property ImportFileName As String
        Get
            Return _ImportFileName
        End Get
        Set(value As String)
            _ImportFileName = value
            OnPropertyChanged("ImportFileName")
        End Set
    End Property
    Public Property ResponseSummaryPerQuestionTemplateFilePath As String
        Get
            Return _ResponseSummaryPerQuestionTemplateFilePath
        End Get
        Set(value As String)
            _ResponseSummaryPerQuestionTemplateFilePath = value
            OnPropertyChanged("ResponseSummaryPerQuestionTemplateFilePath")
        End Set
    End Property
    Public Property ImportedSessionName As String
        Get
            Return _ImportedSessionName
        End Get
        Set(value As String)
            _ImportedSessionName = value
            OnPropertyChanged("ImportedSessionName")
        End Set
    End Property

    Private MyPowerPointHelper As New PowerPointHelper
    Private MyPowerPointDocument As New PowerPointDocument
    Private MySectionsInfo As New BindingList(Of SectionInfo)
    ''' <summary>
    ''' Upper-case adorner markers. Answer text is upper-cased and stripped of spaces before it is
    ''' searched for the points marker, so these must stay upper-case and contain no spaces.
    ''' </summary>
    Private AnswerIsCorrectAdornerName As String = "CORRECT"
    Private AnswerPointsAdornerName As String = "POINTS="

    ''' <summary>
    ''' Renders every slide of the file to JPG images in the given folder and returns the slide
    ''' count reported by the convertor. Each failure is wrapped in an exception naming this method,
    ''' with the original kept as the inner exception.
    ''' </summary>
    Private Function CreateImageFilesFromSlides(ByVal PowerPointFileFullPathName As String,
                                                ByVal SlideJPGsFolderName As String,
                                                ByVal ClearExistingFilesFromOutputFolderFirst As Boolean
                                                ) As Integer

        Dim ReturnSlideCount As Integer = 0

        Try

            Try
                ' Deleting the whole folder removes images left by an earlier, possibly longer
                ' deck. Otherwise stale higher-numbered slide files would remain beside the new
                ' ones.
                If ClearExistingFilesFromOutputFolderFirst Then
                    If My.Computer.FileSystem.DirectoryExists(SlideJPGsFolderName) Then
                        My.Computer.FileSystem.DeleteDirectory(SlideJPGsFolderName, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Problem deleting import directory. ", ex)
            End Try

            Try
                If Not My.Computer.FileSystem.DirectoryExists(SlideJPGsFolderName) Then
                    My.Computer.FileSystem.CreateDirectory(SlideJPGsFolderName)
                End If
            Catch ex As Exception
                Throw New Exception("Problem creating import directory. ", ex)
            End Try

            If My.Computer.FileSystem.FileExists(PowerPointFileFullPathName) Then
                Dim MyPPTXSlideToFileConvertor As New PPTXConvertor.PPTXSlideToImageFileConvertor
                ' The Finally block closes the convertor's PowerPoint process even when the
                ' conversion throws, so no process is left running after a failed import.
                Try
                    MyPPTXSlideToFileConvertor.SetFileName(PowerPointFileFullPathName)
                    ReturnSlideCount = MyPPTXSlideToFileConvertor.CreateImageFilesFromSlides(SlideJPGsFolderName, True, ImageFileType.JPG)
                Finally
                    MyPPTXSlideToFileConvertor.ClosePPTProcessSafely()
                End Try
            Else
                Throw New Exception("Can not create images.  File does not exist: " & PowerPointFileFullPathName)
            End If

        Catch ex As Exception
            Throw New Exception("CreateImageFilesFromSlides() ", ex)
        End Try

        Return ReturnSlideCount

    End Function

    ''' <summary>
    ''' Loads the file's section structure, derives ImportFileName and a timestamped
    ''' ImportedSessionName, and then, only for QA_Trivia, adds one group per recognised section.
    ''' Sections of other types are skipped.
    ''' </summary>
    Public Sub ImportSessionFromPowerPoint(ByVal PowerPointFileFullPathName As String)

        Try
            Dim OutputSlideJPGsFolderName As String = String.Empty
            Dim SessionSlideImageCount As Integer

            MyPowerPointDocument.LoadFromOpenXMLPowerPointFile(PowerPointFileFullPathName)
            ' LastIndexOf is zero-based. Adding 1 converts it to Mid's one-based position, and the
            ' second 1 skips the backslash. For C:\Decks\Quiz.pptx, LastIndexOf gives 8, so Mid
            ' starts at 10 and returns Quiz.pptx. With no backslash, the result is -1 + 2 = 1, and
            ' the whole string is kept.
            ImportFileName = Mid(PowerPointFileFullPathName, PowerPointFileFullPathName.LastIndexOf("\") + 1 + 1)
            ' The comparison is case-sensitive, so only a lowercase .pptx extension (5 characters)
            ' is cut off. A name like Quiz.PPTX keeps its extension in the session name.
            If ImportFileName.EndsWith(".pptx") Then
                ImportedSessionName = Mid(ImportFileName, 1, ImportFileName.Length - 5)
            Else
                ImportedSessionName = ImportFileName
            End If
            ' Appending the minute-resolution timestamp makes sessions imported from the same file
            ' at different minutes get different names.
            ImportedSessionName = ImportedSessionName & "_" & CurrentDateTimeAsString()

            Select Case ImportedSessionType
                Case ImportedSessionTypeEnumeration.QA_Trivia '"QA/Trivia"

                    Dim QuestionGroupCounter As Integer
                    For Each MyPowerPointSection As PowerPointSection In MyPowerPointDocument.PowerPointSectionList.PowerPointSections

                        ' The counter advances for every section, including section types that no
                        ' case handles. Group ordinals therefore follow section positions and can
                        ' have gaps.
                        QuestionGroupCounter += 1
                        Select Case MyPowerPointSection.SectionType
                            Case PowerPointSection.SectionTypeEnumeration.TitleSlide
                                LoadImportedQuestionGroup(QuestionGroupCounter, ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration.TitleSlideGroup, MyPowerPointSection)
                            Case PowerPointSection.SectionTypeEnumeration.BackgroundDefault
                                LoadImportedQuestionGroup(QuestionGroupCounter, ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration.DefaultBackgroundGroup, MyPowerPointSection)
                            Case PowerPointSection.SectionTypeEnumeration.TeamFilterQuestion
                                LoadImportedQuestionGroup(QuestionGroupCounter, ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration.TeamFilterQuestionGroup, MyPowerPointSection)
                            Case PowerPointSection.SectionTypeEnumeration.Generic
                                LoadImportedQuestionGroup(QuestionGroupCounter, ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration.GenericQuestionGroup, MyPowerPointSection)
                            Case PowerPointSection.SectionTypeEnumeration.TriviaQuestionGroup
                                LoadImportedQuestionGroup(QuestionGroupCounter, ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration.TriviaQuestionGroup, MyPowerPointSection)
                        End Select
                    Next

            End Select

            ' Runs after the groups are built, because it reads the first question of the default
            ' background group created by the loop.
            DefaultBackgroundImageFileFullPathName = GetBackgroundImageFileFullPathName(BackgroundTypeEnumeration.DefaultBackground)

        Catch ex As Exception
            Throw New Exception("ImportSessionFromPowerPoint() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Formats the current local time as year_Mon_DD@am|pm_HH_MM using a 12-hour clock. For
    ''' example, 2:05 pm on the 7th of March gives &lt;year&gt;_Mar_07@pm_02_05. Hours 0 and 12 both
    ''' become 12, giving 12am at midnight and 12pm at noon.
    ''' </summary>
    Private Function CurrentDateTimeAsString() As String

        Dim ReturnString As String = String.Empty
        Dim MonthString As String = String.Empty
        Dim DayString As String = String.Empty
        Dim HourString As String = String.Empty
        Dim MinuteString As String = String.Empty
        Dim Hour24 As Integer = 0
        Dim AMorPM As String = String.Empty
        Dim CurrentTime As DateTime = Now

        Try

            Select Case CurrentTime.Month
                Case 1
                    MonthString = "Jan"
                Case 2
                    MonthString = "Feb"
                Case 3
                    MonthString = "Mar"
                Case 4
                    MonthString = "Apr"
                Case 5
                    MonthString = "May"
                Case 6
                    MonthString = "Jun"
                Case 7
                    MonthString = "Jul"
                Case 8
                    MonthString = "Aug"
                Case 9
                    MonthString = "Sep"
                Case 10
                    MonthString = "Oct"
                Case 11
                    MonthString = "Nov"
                Case 12
                    MonthString = "Dec"
            End Select

            ' Day is an Integer assigned to a String, so VB converts it implicitly. The length
            ' check then pads single digits, so 7 becomes 07.
            DayString = CurrentTime.Day
            If DayString.Length = 1 Then
                DayString = "0" & DayString
            End If

            If CurrentTime.Hour < 12 Then
                Hour24 = CurrentTime.Hour
                AMorPM = "am"
            Else
                Hour24 = CurrentTime.Hour - 12
                AMorPM = "pm"
            End If
            If Hour24 = 0 Then
                Hour24 = 12
            End If

            HourString = Hour24.ToString
            If HourString.Length = 1 Then
                HourString = "0" & HourString
            End If

            MinuteString = CurrentTime.Minute
            If MinuteString.Length = 1 Then
                MinuteString = "0" & MinuteString
            End If

            ReturnString = CurrentTime.Year & "_" & MonthString & "_" & DayString & "@" & AMorPM & "_" & HourString & "_" & MinuteString

        Catch ex As Exception
            Throw New Exception("CurrentDateTimeAsString() ", ex)
        End Try

        Return ReturnString

    End Function

    ''' <summary>
    ''' Returns True when the upper-cased adorner text contains CORRECT anywhere. The parameter is
    ''' untyped, so UCase receives it as Object.
    ''' </summary>
    Private Function ExtractIsCorrectFromAdorners(RawAdornersText) As Boolean

        Dim ReturnIsCorrect As Boolean = False
        If UCase(RawAdornersText).contains("CORRECT") Then
            ReturnIsCorrect = True
        End If
        Return ReturnIsCorrect

    End Function

    ''' <summary>
    ''' Reads the number that follows POINTS= in adorner text such as "[CORRECT] [POINTS=50]".
    ''' Spaces are removed and the text upper-cased to give "[CORRECT][POINTS=50]". IndexOf finds
    ''' the marker at 10, and 10 + 7 + 1 = 18 is the one-based Mid position of the 5. The tail "50]"
    ''' loses CORRECT and the brackets, leaving 50. When there is no marker or no numeric tail, the
    ''' function result is never assigned, so it returns 0.
    ''' </summary>
    Private Function ExtractAnswerPointsFromAdorners(RawAdornersText As String) As Integer

        Dim PositionNumber As Integer = 0
        Dim NumericPoints As String = String.Empty

        RawAdornersText = RawAdornersText.Replace(" ", "")
        RawAdornersText = UCase(RawAdornersText)
        If RawAdornersText.Contains(AnswerPointsAdornerName) Then
            PositionNumber = RawAdornersText.IndexOf(AnswerPointsAdornerName) + AnswerPointsAdornerName.Length + 1
            NumericPoints = Mid(RawAdornersText, PositionNumber)
            NumericPoints = NumericPoints.Replace(AnswerIsCorrectAdornerName, "")
            NumericPoints = NumericPoints.Replace("[", "")
            NumericPoints = NumericPoints.Replace("]", "")
            NumericPoints = NumericPoints.Trim
            If IsNumeric(NumericPoints) Then
                ' IsNumeric has already passed, so VB's implicit String-to-Integer conversion here
                ' does not throw.
                ExtractAnswerPointsFromAdorners = NumericPoints
            End If
        End If

    End Function
    ''' <summary>
    ''' Converts one PowerPoint section into a group. Each slide becomes a question whose ID is the
    ''' slide's position within the presentation, and the slide's texts from index 1 onward become
    ''' its answers. The finished group is appended to ImportedQuestionGroups.
    ''' </summary>
    Private Sub LoadImportedQuestionGroup(ByVal TargetQuestionGroupOrdinal As Integer,
                                          ByVal TargetImportedQuestionGroupType As ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration,
                                          ByVal TargetPowerPointSection As PowerPointSection
                                          )

        Dim MyImportedQuestionGroup As New ImportedQuestionGroup
        Dim SlideCount As Integer = 0
        MyImportedQuestionGroup.ImportedQuestionGroupType = TargetImportedQuestionGroupType
        MyImportedQuestionGroup.Ordinal = TargetQuestionGroupOrdinal
        MyImportedQuestionGroup.Descriptor = TargetPowerPointSection.Descriptor

        For Each PowerPointSlide In TargetPowerPointSection.PowerPointSlides

            ' Counts slides within this section only. It starts at 1 for the section's first slide
            ' and feeds the default points rule below.
            SlideCount += 1
            Dim MyImportedQuestion As New ImportedQuestion
            MyImportedQuestion.ID = PowerPointSlide.SlideOrdinalWithinPresentation
            MyImportedQuestion.QuestionText = PowerPointSlide.TitleText
            MyImportedQuestion.BackgroundImageFileFullPathName = PowerPointSlide.SlideImageFileName
            MyImportedQuestion.SlideWidth = PowerPointSlide.SlideWidth
            MyImportedQuestion.SlideHeight = PowerPointSlide.SlideHeight

            If PowerPointSlide.SlideTexts Is Nothing = False Then
                ' The loop starts at index 1, so SlideTexts(0) never becomes an answer. A slide
                ' with only one text yields a question with no answers.
                For SlideTextCount As Integer = 1 To PowerPointSlide.SlideTexts.Count - 1

                    Dim MyImportedAnswer As New ImportedAnswer
                    MyImportedAnswer.AnswerText = PowerPointSlide.SlideTexts(SlideTextCount).DisplayText
                    MyImportedAnswer.IsCorrect = ExtractIsCorrectFromAdorners(PowerPointSlide.SlideTexts(SlideTextCount).Adorners)
                    MyImportedAnswer.AnswerPoints = ExtractAnswerPointsFromAdorners(PowerPointSlide.SlideTexts(SlideTextCount).Adorners)
                    ' A correct answer without an explicit, non-zero points value earns 100 times
                    ' its slide's position in the section. For example, a correct answer on the
                    ' third slide gets 300. Incorrect answers without points stay at 0.
                    If MyImportedAnswer.AnswerPoints = 0 AndAlso MyImportedAnswer.IsCorrect Then
                        MyImportedAnswer.AnswerPoints = 100 * SlideCount
                    End If
                    MyImportedQuestion.ImportedAnswers.Add(MyImportedAnswer)

                Next
            End If
            MyImportedQuestionGroup.ImportedQuestions.Add(MyImportedQuestion)
        Next

        ImportedQuestionGroups.Add(MyImportedQuestionGroup)

    End Sub

    ''' <summary>
    ''' Returns the first question of the title slide group, or Nothing when that group has no
    ''' questions.
    ''' </summary>
    Public Function GetImportedTitleSlide() As ImportedQuestion
        Dim TitleSlideGroup As ImportedQuestionGroup = FindImportedQuestionGroupByType(ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration.TitleSlideGroup)
        If TitleSlideGroup Is Nothing = False Then
            If TitleSlideGroup.ImportedQuestions.Count > 0 Then
                Return TitleSlideGroup.ImportedQuestions(0)
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    Public Function GetImportedTeamFilterQuestion() As ImportedQuestion
        Dim TeamFilterQuestionGroup As ImportedQuestionGroup = FindImportedQuestionGroupByType(ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration.TeamFilterQuestionGroup)
        If TeamFilterQuestionGroup Is Nothing = False Then
            If TeamFilterQuestionGroup.ImportedQuestions.Count > 0 Then
                Return TeamFilterQuestionGroup.ImportedQuestions(0)
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the background image path of the first question in the default background group. It
    ''' returns String.Empty when no such group was imported, because the lookup then yields an
    ''' empty group with no questions.
    ''' </summary>
    Public Function GetBackgroundImageFileFullPathName(ByVal TargetBackgroundType As BackgroundTypeEnumeration) As String
        Dim ReturnImageFileFullPathName As String = String.Empty
        Dim DefaultBackgroundGroup As ImportedQuestionGroup = FindImportedQuestionGroupByType(ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration.DefaultBackgroundGroup)
        If DefaultBackgroundGroup Is Nothing = False Then
            If DefaultBackgroundGroup.ImportedQuestions.Count > 0 Then
                ReturnImageFileFullPathName = DefaultBackgroundGroup.ImportedQuestions(0).BackgroundImageFileFullPathName
            End If
        End If
        Return ReturnImageFileFullPathName
    End Function

    ''' <summary>
    ''' Returns the last group in the list whose type matches. When nothing matches, it returns a
    ''' new empty group rather than Nothing, so callers reach their Count checks instead of their
    ''' Nothing branches.
    ''' </summary>
    Public Function FindImportedQuestionGroupByType(ByVal TargetImportedQuestionGroupType As ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration) As ImportedQuestionGroup
        Dim ReturnImportedQuestionGroup As New ImportedQuestionGroup
        For Each ImportedQuestionGroup In ImportedQuestionGroups
            If ImportedQuestionGroup.ImportedQuestionGroupType = TargetImportedQuestionGroupType Then
                ReturnImportedQuestionGroup = ImportedQuestionGroup
            End If
        Next
        Return ReturnImportedQuestionGroup
    End Function

    ''' <summary>
    ''' Scans every group and returns the last question whose ID matches. It returns Nothing when no
    ''' question matches, because the function result is never assigned.
    ''' </summary>
    Public Function GetImportedQuestionByID(ByVal TargetID As Integer) As ImportedQuestion

        For Each ImportQuestionGroup In ImportedQuestionGroups
            For Each ImportedQuestion In ImportQuestionGroup.ImportedQuestions
                If ImportedQuestion.ID = TargetID Then
                    GetImportedQuestionByID = ImportedQuestion
                End If
            Next
        Next

    End Function

    ''' <summary>
    ''' Renders the deck's slides to JPGs in an ImportedSlides folder under the
    ''' QuestionResponseSummaries location, clearing that folder first. For the four listed session
    ''' types, it then loads all slides into one generic group. The image step runs before the
    ''' session-type check, so it happens for every type.
    ''' </summary>
    Public Async Function ImportSessionFromPowerPoint2013(ByVal PowerPointFileFullPathName As String) As Task

        Try

            ImportFileName = Mid(PowerPointFileFullPathName, PowerPointFileFullPathName.LastIndexOf("\") + 1 + 1)
            If ImportFileName.EndsWith(".pptx") Then
                ImportedSessionName = Mid(ImportFileName, 1, ImportFileName.Length - 5)
            Else
                ImportedSessionName = ImportFileName
            End If
            ImportedSessionName = ImportedSessionName & "_" & CurrentDateTimeAsString()

            Dim OutputSlideJPGsFolderName As String = PathsLocator.GetFolderPath(PathsLocator.LocationNames.QuestionResponseSummaries) & "\ImportedSlides"
            Dim SessionSlideImageCount As Integer

            SessionSlideImageCount = CreateImageFilesFromSlides(PowerPointFileFullPathName, OutputSlideJPGsFolderName, True)
            Select Case ImportedSessionType

                Case ImportedSessionTypeEnumeration.QA_Trivia, ImportedSessionTypeEnumeration.AttendeeResponseSession, ImportedSessionTypeEnumeration.QuestionsAndAnswers, ImportedSessionTypeEnumeration.Category '"QA/Trivia"
                    Await LoadImportedQuestionGenericGroup(PowerPointFileFullPathName, OutputSlideJPGsFolderName)

            End Select

            ' Only a generic group is added on this path. A default background path is found only
            ' if an earlier import added a default background group; otherwise this is
            ' String.Empty.
            DefaultBackgroundImageFileFullPathName = GetBackgroundImageFileFullPathName(BackgroundTypeEnumeration.DefaultBackground)

        Catch ex As Exception
            Throw New Exception("ImportSessionFromPowerPoint2013() ", ex)
        End Try

    End Function

    ''' <summary>
    ''' Builds a single generic group from the external parser. It numbers slides from 1 and points
    ''' each question's background at SlideN.JPG in the given folder. These paths are built, not
    ''' checked, so they depend on the images written by CreateImageFilesFromSlides.
    ''' </summary>
    Private Async Function LoadImportedQuestionGenericGroup(ByVal PowerPointFileFullPathName As String, ByVal SlideJPGsFolderName As String) As Task
        Try

            Dim MyImportedQuestionGroup As New ImportedQuestionGroup
            Dim SlideSizeX As Integer = 1024
            Dim SlideSizeY As Integer = 768
            Dim EzVoteParser As New EZVotePPTXParser.EZVoteParser(PowerPointFileFullPathName, "Aspose License\\Aspose.Slides.lic")

            ' The parser's data must be initialised before any of its slide queries are called
            ' below.
            Await EzVoteParser.InitializeData()

            ' The ordinal continues after any groups already in the list. With two existing
            ' groups, this group gets ordinal 3.
            MyImportedQuestionGroup.Ordinal = ImportedQuestionGroups.Count + 1
            MyImportedQuestionGroup.ImportedQuestionGroupType = ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration.GenericQuestionGroup
            MyImportedQuestionGroup.Descriptor = "Default Imported Question Group"

            ' Maps the parser's aspect label to pixel sizes. A label that matches no case keeps
            ' the 1024 by 768 set above.
            Select Case EzVoteParser.Slide_GetSlideSize
                Case "4x3"""
                    SlideSizeX = 1024
                    SlideSizeY = 768
                Case "16x9"
                    SlideSizeX = 1600
                    SlideSizeY = 900
                Case "16x10"
                    SlideSizeX = 1600
                    SlideSizeY = 1000
            End Select

            For iSlide As Integer = 1 To EzVoteParser.Presentation_GetSlideCount
                Dim MyImportedQuestion As New ImportedQuestion
                MyImportedQuestion.ID = iSlide
                MyImportedQuestion.Title = ""

                MyImportedQuestion.BackgroundImageFileFullPathName = SlideJPGsFolderName & "\Slide" & iSlide & ".JPG"
                MyImportedQuestion.QuestionText = EzVoteParser.Slide_GetTitleText(iSlide)
                MyImportedQuestion.SlideWidth = SlideSizeX
                MyImportedQuestion.SlideHeight = SlideSizeY

                ' Answers are parser items 1 through the item count of the slide, taken from the
                ' item set selected by the final 0 argument. Only text and correctness are set, so
                ' AnswerPoints stays at its default.
                For i As Integer = 1 To EzVoteParser.Slide_GetItemsCount(iSlide, 0)

                    Dim MyImportedAnswer As New ImportedAnswer
                    MyImportedAnswer.AnswerText = EzVoteParser.Slide_GetItemText(iSlide, i, 0)
                    MyImportedAnswer.IsCorrect = EzVoteParser.Slide_GetAnswerIsCorrect(iSlide, i)
                    MyImportedQuestion.ImportedAnswers.Add(MyImportedAnswer)

                Next

                MyImportedQuestionGroup.ImportedQuestions.Add(MyImportedQuestion)

            Next

            ImportedQuestionGroups.Add(MyImportedQuestionGroup)
        Catch ex As Exception
            ' Wraps any parser or loading failure with this method's name, keeping the original as
            ' the inner exception. The enclosing import then wraps it again.
            Throw New Exception("LoadImportedQuestionGenericGroup() ", ex)
        End Try
    End Function

End Class
