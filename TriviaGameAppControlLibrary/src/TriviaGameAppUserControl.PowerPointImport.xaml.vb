' Builds a new template game session from a PowerPoint file and holds the state list and delegate
' types that a hosting application uses to follow the game. CreateSession asks the user for a
' .pptx file and stores an empty session under the given name. It then imports that file's
' question groups into the session's resource folder and turns each imported question and its
' answers into a slide. Finally it adds teams from the enabled team settings and saves again. The
' session is held in the shared field MyTemplateSessionForEditing, which is also what the method
' returns. Failures go to HandleException and give Nothing.
Imports System.IO
Imports System.Threading
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Xml.Serialization
Imports ARModels
Imports HardwarePollingManager
Imports PowerPointAutomation
Imports ScoringControlsLibrary

Partial Public Class TriviaGameAppUserControl
    Inherits UserControl

    'Controls state changes in this app
    Public Enum StateEnumeration
        'Normal application flow
        StartApp = 0
        AutoDetectingBases = 1
        ChooseGameSession = 2
        ShowGameTitle = 3
        StartGame = 4
        PollTeamQuestion = 5
        ChooseNextSlide = 6
        OpenPolling = 7
        StartCountdown = 8
        EndCountdown = 9
        ClosePolling = 10
        ShowResults = 11
        ShowScores = 12
        ShowLeaderBoard = 13
        ShowWinners = 14
        EndSession = 15
        ExportData = 16
        CloseApp = 17
    End Enum

#Region "Public Events"

    'Event that controlling universal application can hook
    Public Delegate Sub GameStartEventHandler()
    Public Delegate Sub PollingClosedEventHandler(ByRef pollHeaderObj As HardwarePollingManager.PollHeader)
    Public Delegate Sub PollingSessionEndedEventHandler()
    Public Delegate Sub PollingSessionStartedEventHandler(ByRef pollHeaderObj As HardwarePollingManager.PollHeader)
#End Region

#Region "Private Methods"

    Private Async Function CreateSession(TargetSessionName As String) As Threading.Tasks.Task(Of Session)
        Try

            ' A Nothing name also equals "" in Visual Basic, so it fails here too; a name of only
            ' spaces passes. The thrown message reaches the outer handler, which returns Nothing.
            If TargetSessionName = "" Then
                Throw New Exception("Please enter a name for the new session.")
            End If

            Dim ImportFileFullPath As String = String.Empty

            Try

                Dim OpenPPTDlg = New Microsoft.Win32.OpenFileDialog

                OpenPPTDlg.DefaultExt = ".pptx"
                OpenPPTDlg.Filter = "Session Import file (.pptx)|*.pptx"

                ' ShowDialog returns a nullable Boolean. When the user cancels, the method returns
                ' Nothing before any session is stored.
                If OpenPPTDlg.ShowDialog.Value Then
                    Mouse.OverrideCursor = Cursors.Wait

                    ImportFileFullPath = OpenPPTDlg.FileName


                    Mouse.OverrideCursor = Nothing
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            'The new session
            MyTemplateSessionForEditing = New Session(True)
            MyTemplateSessionForEditing.SessionName = TargetSessionName
            MyARServiceForFileSystem.PutTemplateSession(MyTemplateSessionForEditing)

            Try

                Mouse.OverrideCursor = Cursors.Wait

                Dim MyPowerPointImportManager As New OfficeOXMLLibrary.ImportedSession()


                MyPowerPointImportManager.ImportedSessionType = OfficeOXMLLibrary.ImportedSession.ImportedSessionTypeEnumeration.QuestionsAndAnswers
                MyPowerPointImportManager.ImportFolderName = MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(MyTemplateSessionForEditing.SessionKey)

                ' The import writes its slide images into the session's resource folder, which is
                ' the ImportFolderName set above.
                Await MyPowerPointImportManager.ImportSessionFromPowerPoint2013(ImportFileFullPath)

                'Copy the default slide background from the application install resource file to the resource folder
                Dim SourceFileFullPath As String = MyApplicationInfo.DirectoryPath & "\Resources\DefaultSlideBackground.jpg"
                Dim TargetResourceFolderPath As String = MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(MyTemplateSessionForEditing.SessionKey)
                Dim TargetResourceFileFullPath As String = TargetResourceFolderPath & "\DefaultSlideBackground.jpg"

                ' The folder must exist before the default background can be copied into it; a
                ' missing source image is skipped without error.
                If Not MyComputer.FileSystem.DirectoryExists(TargetResourceFolderPath) Then
                    MyComputer.FileSystem.CreateDirectory(TargetResourceFolderPath)
                End If

                If MyComputer.FileSystem.FileExists(SourceFileFullPath) Then
                    MyComputer.FileSystem.CopyFile(SourceFileFullPath, TargetResourceFileFullPath)
                End If

                For Each ImportedQuestionGroup As OfficeOXMLLibrary.ImportedQuestionGroup In MyPowerPointImportManager.ImportedQuestionGroups
                    For Each ImportedQuestion As OfficeOXMLLibrary.ImportedQuestion In ImportedQuestionGroup.ImportedQuestions

                        Dim Slide As New ARModels.Slide

                        ' The slide ordinal comes from the imported question ID, so background
                        ' file names follow the IDs; for example, ID 3 gives "Slide3.jpg".
                        Slide.SlideOrdinal = ImportedQuestion.ID
                        Slide.Question.QuestionText = ImportedQuestion.QuestionText

                        For Each ImportedAnswer As OfficeOXMLLibrary.ImportedAnswer In ImportedQuestion.ImportedAnswers
                            Dim AnswerBuffer As New ARModels.Answer
                            ' Ordinals count from the answers already added, so three imported
                            ' answers get 1, 2 and 3 in import order.
                            AnswerBuffer.AnswerOrdinal = Slide.Question.Answers.Count + 1
                            AnswerBuffer.AnswerText = ImportedAnswer.AnswerText
                            AnswerBuffer.AnswerIsCorrect = ImportedAnswer.IsCorrect
                            AnswerBuffer.AnswerPoints = ImportedAnswer.AnswerPoints
                            Slide.Question.Answers.Add(AnswerBuffer)
                        Next

                        Slide.BackgroundImageFileFullPath = MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(MyTemplateSessionForEditing.SessionKey) & "\Slide" & Slide.SlideOrdinal & ".jpg"

                        ' The move runs only when the paths differ, so a file already in the right
                        ' place is not moved onto itself.
                        If Slide.BackgroundImageFileFullPath <> ImportedQuestion.BackgroundImageFileFullPathName Then
                            MyComputer.FileSystem.MoveFile(ImportedQuestion.BackgroundImageFileFullPathName, Slide.BackgroundImageFileFullPath)
                        End If

                        MyTemplateSessionForEditing.Slides.Add(Slide)
                    Next
                Next
            Catch ex As Exception
                ' Any import or conversion failure deletes the partly built session and rethrows
                ' with the cause attached. The outer handler then reports it.
                MyARServiceForFileSystem.DeleteTemplateSession(MyTemplateSessionForEditing)
                Throw New Exception("Game session not created.", ex)
            Finally
                ' Runs on both success and failure, so the wait cursor never stays on after the
                ' import.
                Mouse.OverrideCursor = Nothing
            End Try

            Dim TeamNameList As New List(Of String)

            For Each TeamConfigurationViewModelBuffer As TeamConfigurationViewModel In MySessionSettingsViewModel.TeamConfigurationViewModels
                If TeamConfigurationViewModelBuffer.IsEnabled Then
                    ' Blank names fall back to the team's ordinal; for example, ordinal 2 gives
                    ' "Team 2". Disabled teams are left out entirely.
                    If TeamConfigurationViewModelBuffer.TeamName.Trim = "" Then
                        TeamNameList.Add("Team " & TeamConfigurationViewModelBuffer.Ordinal)
                    Else
                        TeamNameList.Add(TeamConfigurationViewModelBuffer.TeamName)
                    End If
                End If
            Next

            ' Teams are rebuilt from the collected names. The save that follows stores the slides
            ' and teams together.
            RecreateTeams(MyTemplateSessionForEditing, TeamNameList)

            'Save the session
            MyARServiceForFileSystem.PutTemplateSession(MyTemplateSessionForEditing)
        Catch ex As Exception
            ' All failures end here, including the wrapped import failure, and the caller receives
            ' Nothing.
            HandleException(ex, "CreateSession", False)
            Return Nothing
        End Try

        Return MyTemplateSessionForEditing

    End Function

#End Region

End Class
