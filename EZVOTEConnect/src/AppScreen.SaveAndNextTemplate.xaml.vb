' Saves and advances poll sessions from the operator window. Background work, such as building the
' participant group text and reading grid settings, runs through Task.Run while the UI awaits the
' results before saving them. For the ElectionsTownvote app type, the end-session button saves the
' election session and quits. For other app types it ends the slideshow with data saved and hides
' the operator controls. The next-template button takes the same end-and-save path, then gives the
' next template a fresh MultiVoteDataManager.
Imports System.Reflection
Imports System.Windows.Markup
Imports EZVOTEConnect.CommonComponents
Imports ListViewerControl
Imports MahApps.Metro.Controls.Dialogs
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports PollDataStore.InMenoryDataManagement
Imports PollModels
Imports SubscriptionModels

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window
    Implements IDisposable, IComponentConnector

    Private Async Sub GetParticipantGroups()
        Try
            _LogerTest.LogInformation("GetParticipantGroups()", "Start")
            ' SetParticipantGroupsText runs on a thread pool thread, and the End log entry is
            ' written only after it finishes; any exception it throws surfaces at this Await and
            ' reaches HandleException.
            Await Task.Run(AddressOf SetParticipantGroupsText)
            _LogerTest.LogInformation("GetParticipantGroups()", "End")
        Catch ex As Exception
            HandleException(ex, "GetParticipantGroups")
        End Try
    End Sub


#Region "Save and Next Template"

    Private Async Sub LocallyStoreSettings()

        ' Both settings reads start before either is awaited, so they run at the same time rather
        ' than one after the other.
        Dim votingGridTask = Task.Run(Function()
                                          Return MyElectionAppUserControl.GetVotingGridSidebarSettings()
                                      End Function)

        Dim topicTask = Task.Run(Function()
                                     Return _ElectionAppStateManager.GetTopicTypeGridSettings()
                                 End Function)

        Dim votingGridSettings = Await votingGridTask
        Dim topicGrid = Await topicTask

        ' Only the voting grid and topic grid slots are filled here; the other three arguments are
        ' passed as Nothing.
        _ElectionAppStateManager.SaveState(Nothing, votingGridSettings, Nothing, topicGrid, Nothing)
        If MyElectionMainAppUserControl.QuestionViewModel IsNot Nothing Then
            If IsRestored = True Then
                Dim quesList = MyElectionMainAppUserControl.QuestionViewModel.QuestionList
                _ElectionAppStateManager.SaveQuestionsState(quesList.ToList)
            End If
        End If

    End Sub


    Private Async Sub EndSessionSaveDataButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            'THIS FUNCCTIONAILTY WILL NOT EXTEND FOR ADDITIONAL SESSION VERSIONS
            If AppStateModel.PollingAppType.Equals(DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote) Then
                ''This will store the setting files so that the window will resume after app quits
                If Me.IsLastPollingSessionOnProjectorScreen = False Then
                    Me.MyElectionAppUserControl.SaveSession()
                Else
                    Me.VotingGrid.VotingGridElectionAppUserControl.SaveSession()
                End If

                'The session belongs to this scenario, then we quit this 
                'appplication as it was a close operation not a save      
                QuitApp()
            ElseIf NoValidationErrorExists() Then
                _PlaylistUnsavedSessionFlag = False
                Await EndSlideShowWithSaveDataAsync(True) 'End the poll and the end poll function should handle the save datatwo functions
                HideOperatorView()
                BeginHideOperatorPollingControlsStoryboard()
                HideLongOperationPopup()
            End If
        Catch ex As Exception
            HandleException(ex, "EndSessionSaveDataButton_Click")
        End Try
    End Sub

    Private Async Sub btnStartNextTemplate_Click(sender As Object, e As RoutedEventArgs) Handles btnStartNextTemplate.Click
        Try
            ' The empty branch makes the click do nothing only when the last template is playing
            ' and validation errors exist; in every other case the current template is ended and
            ' saved.
            If IsLastTemplatePlaying() AndAlso NoValidationErrorExists() = False Then
            Else
                Await EndSlideShowWithSaveDataAsync(True)
                HideOperatorView()
                BeginHideOperatorPollingControlsStoryboard()
                ' The data manager is replaced only after the awaited save has completed, so the
                ' next template starts with a new instance.
                CommonComponents.MultiVoteDataManagerObj = New MultiVoteDataManager()

                _IsMetadataComplete = False

                StartPollNextTemplate()

                If _ForceEndSession = True Then
                    MoveOutOfCurrentSession()
                End If
            End If
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub


#End Region


End Class
End Namespace
