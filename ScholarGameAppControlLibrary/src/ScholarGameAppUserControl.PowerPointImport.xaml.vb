Imports System.Threading
Imports System.Windows.Input

Imports HardwarePollingManager
Imports PPTAutomation
Imports ARServiceForFileSystem
Imports OfficeOXMLLibrary

Partial Public Class ScholarGameAppUserControl
  Inherits System.Windows.Controls.UserControl

  Delegate Sub PollingClosedEventHandler(ByRef pollHeaderObj As HardwarePollingManager.PollHeader)

  Delegate Sub GameStartEventHandler()

  Delegate Sub PollingSessionEndedEventHandler()

  Delegate Sub PollingSessionStartedEventHandler(ByRef pollHeaderObj As HardwarePollingManager.PollHeader)

  Private Async Function CreateSession(targetSessionName As String) As Task(Of ARModels.Session)
    Try
      ' In Visual Basic, Nothing also equals "", so a missing name throws here too.
      If targetSessionName = "" Then
        Throw New System.Exception("Please enter a name for the new session.")
      End If

      Dim PowerPointFileLongName As String = String.Empty

      Try
        'Browse for a PowerPoint file to import.
        Dim myOpenFileBrowser As New Microsoft.Win32.OpenFileDialog()
        myOpenFileBrowser.DefaultExt = ".pptx"
        myOpenFileBrowser.Filter = "Session Import file (.pptx)|*.pptx"
        ' The dialog returns False when cancelled, and the method then returns Nothing.
        If myOpenFileBrowser.ShowDialog().Value Then
          System.Windows.Input.Mouse.OverrideCursor = Cursors.Wait
          PowerPointFileLongName = myOpenFileBrowser.FileName
          System.Windows.Input.Mouse.OverrideCursor = Nothing
        Else
          ' Action cancelled.
          Return Nothing
        End If
      Catch ex As Exception
        MsgBox(ex.Message)
      End Try

      'Create new session; name it and then save it in template source project area,
      MyTemplateSessionForEditing = New ARModels.Session(True)

      MyTemplateSessionForEditing.SessionName = targetSessionName
      ' The session is saved before the import so that the failure path below has a stored session
      ' to delete.
      MyARServiceForFileSystem.PutTemplateSession(MyTemplateSessionForEditing)

      Try
        Mouse.OverrideCursor = Cursors.Wait

        'Import the PowerPoint file into the session template resources folder.
        Dim myPPTImporter As New ImportedSession
        myPPTImporter.ImportedSessionType = ImportedSession.ImportedSessionTypeEnumeration.AttendeeResponseSession
        myPPTImporter.ImportFolderName = MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(MyTemplateSessionForEditing.SessionKey)

        Await myPPTImporter.ImportSessionFromPowerPoint2013(PowerPointFileLongName)

        Dim DefaultSlideBackgroundImageFileFullPath As String = MyApplicationInfo.DirectoryPath + "\Resources\DefaultSlideBackground.jpg"
        Dim SessionTemplateResourcesDestinationFolder As String = MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(MyTemplateSessionForEditing.SessionKey)
        Dim DefaultExportedSlideBackgroundImageTargetFileFullPath As String _
            = SessionTemplateResourcesDestinationFolder + "\DefaultSlideBackground.jpg"

        ' The folder is created if missing so the default background copy has a destination.
        If Not MyComputer.FileSystem.DirectoryExists(SessionTemplateResourcesDestinationFolder) Then
          MyComputer.FileSystem.CreateDirectory(SessionTemplateResourcesDestinationFolder)
        End If
        If MyComputer.FileSystem.FileExists(DefaultSlideBackgroundImageFileFullPath) Then
          MyComputer.FileSystem.CopyFile(DefaultSlideBackgroundImageFileFullPath, DefaultExportedSlideBackgroundImageTargetFileFullPath)
        End If

        'Create slides.
        'Each slide will have its own answer choices in the answers table with the questions.
        For Each myImportedQuestionGroup In myPPTImporter.ImportedQuestionGroups
          For Each myImportedQuestion In myImportedQuestionGroup.ImportedQuestions
            Dim myTempSlide As New ARModels.Slide
            ' The imported question ID becomes the slide ordinal and therefore also part of the
            ' background file name.
            myTempSlide.SlideOrdinal = myImportedQuestion.ID
            myTempSlide.Question.QuestionText = myImportedQuestion.QuestionText
            For Each myImportedAnswer In myImportedQuestion.ImportedAnswers
              Dim myTempAnswer As New ARModels.Answer
              ' Answer ordinals start at 1 and follow import order, e.g. the third imported answer
              ' gets ordinal 3.
              myTempAnswer.AnswerOrdinal = myTempSlide.Question.Answers.Count + 1
              myTempAnswer.AnswerText = myImportedAnswer.AnswerText
              myTempAnswer.AnswerIsCorrect = myImportedAnswer.IsCorrect
              myTempAnswer.AnswerPoints = myImportedAnswer.AnswerPoints
              myTempSlide.Question.Answers.Add(myTempAnswer)
            Next
            ' The background file is named from the slide ordinal, e.g. ordinal 3 gives
            ' "Slide3.jpg" in the session resources folder.
            myTempSlide.BackgroundImageFileFullPath = MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(MyTemplateSessionForEditing.SessionKey) + "\Slide" + CStr(myTempSlide.SlideOrdinal) + ".jpg"
            ' A file is never moved onto its own path; a move happens only when the imported image
            ' sits under a different name.
            If (myTempSlide.BackgroundImageFileFullPath <> myImportedQuestion.BackgroundImageFileFullPathName) Then
              MyComputer.FileSystem.MoveFile(myImportedQuestion.BackgroundImageFileFullPathName, myTempSlide.BackgroundImageFileFullPath)
            End If
            MyTemplateSessionForEditing.Slides.Add(myTempSlide)
          Next
        Next

      Catch ex As Exception
        ' Removes the partly built session, then rethrows wrapped so the outer handler reports it;
        ' team setup and the final save are skipped.
        MyARServiceForFileSystem.DeleteTemplateSession(MyTemplateSessionForEditing)
        Throw New System.Exception("Game session not created.", ex)
      Finally
        ' Runs on success and failure so the wait cursor is always cleared.
        Mouse.OverrideCursor = Nothing
      End Try

      'Check team names and set teams.
      Dim teamNames As New List(Of String)
      For Each teamConfigurationViewModelObj In MySessionSettingsViewModel.TeamConfigurationViewModels
        If teamConfigurationViewModelObj.IsEnabled Then
          ' Only enabled teams are named; a blank or space-only name becomes "Team " plus the
          ' ordinal, e.g. ordinal 2 gives "Team 2".
          If teamConfigurationViewModelObj.TeamName.Trim = "" Then
            teamNames.Add("Team " + teamConfigurationViewModelObj.Ordinal.ToString)
          Else
            teamNames.Add(teamConfigurationViewModelObj.TeamName)
          End If
        End If
      Next
      RecreateTeams(MyTemplateSessionForEditing, teamNames)

      ' The second save stores the imported slides and the teams.
      MyARServiceForFileSystem.PutTemplateSession(MyTemplateSessionForEditing)

    Catch ex As Exception
      HandleException(ex, "CreateSession", False)
      Return Nothing
    End Try

    Return MyTemplateSessionForEditing

  End Function

  Enum StateEnumeration
    'App state machine values.
    StartApp                      'Start up.
    AutoDetectingBases            'Detecting bases.
    ChooseGameSession             'list game session instances for user to choose or start a new one.
    ShowGameTitle                 'Show title slide.
    StartGame                     'Start a game using this control.
    PollTeamQuestion              'Display instructions for the controller.
    ChooseNextSlide               'Prepare to process the next slide.
    OpenPolling                   'Open polls
    StartCountdown                'Start countdown (timer on host window) and display on group monitor.
    EndCountdown                  'Unblank answer on group monitor.
    ClosePolling                  'Close polls.
    ShowResults                   'Show correct answer on host window
    ShowScores                    'Show super score on group monitor.
    ShowLeaderBoard               'Show leaderboard
    ShowWinners                   'Show winners
    EndSession                    'End session
    ExportData                    'Export data when session is saved.
    CloseApp                      'Close the app
  End Enum

End Class
