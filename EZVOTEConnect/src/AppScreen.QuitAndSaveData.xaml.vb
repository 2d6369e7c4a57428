' Ends a presenter session from this window, either by quitting the app or by answering a
' save-data prompt with save or process later. QuitApp marks the session closed, stores the
' election app state, clears the current Pl and sets the close flag. It then waits briefly off the
' UI thread and posts Close back to the dispatcher. The save handler either opens a long-operation
' popup or ends the slideshow with saving. The process-later handler ends it without saving and
' force-closes the window when exit was pressed.
Imports System.Windows.Threading
Imports OfficeOpenXml
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports CsvHelper
Imports SignalR.EventAggregator
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports Newtonsoft.Json
Imports Microsoft.AspNetCore.SignalR.Client
Imports CloudVoteAPIClientLibrary
Imports PollHubProxyForWPF
Imports MelreTor.ViewModels
Imports MelreTor.ViewModels.Polling
Imports MelreTor.ViewModels.PollingHub
Imports TorvaNex
Imports CloudCommunicationLibrary
Imports System.Globalization.CultureInfo
Imports System.Threading
Imports LoadingSpinnerControl
Imports ListViewerControl
Imports ElectionAppControlLibrary
Imports SlideShowPollingControl
Imports CSVLibrary
Imports EZVOTEConnect.SignalRClient
Imports TriviaGameAppControlLibrary
Imports EZVote_PPTX_Parser
Imports PPTX_Convertor
Imports ClassConverter
Imports PollModels
Imports PollServiceLibrary
Imports SlideShowViewerControl
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Serialization
Imports WelneVex
Imports SignalRConnectionModels
Imports System.Text.Json
Imports CategoryGameAppControlLibrary
Imports ScholarGameAppControlLibrary
Imports CloudVoteAPIViewModels
Imports ARServiceForFileSystem
Imports LoggingLibrary

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window
    Implements IDisposable

    ''' <summary>
    ''' Delay, in milliseconds, that QuitApp waits before closing the window.
    ''' </summary>
    Private Const ParticipantBatchIntervalMs As Integer = 250



    Private Async Sub QuitApp()
        Try
            IsRestored = False
            _SessionState.Status = SessionStatus.Closed
            UpdateCurrentSessionState(_SessionState)
            SaveElectionAppState()
            ResetElectionAppPolledSlideOrdinal()
            ClearCurrentPl()
            AppStateModel.CloseAppFlag = True
            ' The blocking Wait runs on a pool thread so the UI stays responsive, and Close is
            ' queued through the Dispatcher because the window must be closed on its own thread.
            Await Task.Run(Sub()
                               PerformAsyncWait(ParticipantBatchIntervalMs).Wait()
                               Me.Dispatcher.BeginInvoke(New ThreadStart(AddressOf Close), DispatcherPriority.Normal)
                           End Sub)
        Catch ex As Exception
            HandleException(ex, NameOf(QuitApp))
        End Try
    End Sub

    Private Async Sub YesSaveData_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' _ForceEndSession is set only when the step-by-step view is not shown.
            If Not _PresenterViewModelObj.ShowStepByStepView Then _ForceEndSession = True
            ' With a Pl selected or the step-by-step view shown, saving continues in a popup with
            ' CloseAppFlag cleared so the app stays open. Otherwise the slideshow ends with saving
            ' here and the session is left.
            If _IsPlSelected OrElse _PresenterViewModelObj.ShowStepByStepView Then
                PopulateParticipantsViewModel()
                AppStateModel.CloseAppFlag = False
                ShowLongOperationPopup("EndSessionSaveView")
            Else
                Await EndSlideShowWithSaveDataAsync(True)
                HideLongOperationPopup()
                MoveOutOfCurrentSession()
            End If
        Catch ex As Exception
            HandleException(ex, "btnSaveData_Click")
        End Try
    End Sub

    Private Async Sub ProcessLaterButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            _ProcessLaterPressed = True
            _PlaylistUnsavedSessionFlag = False
            ' Passing False ends the slideshow without saving its data.
            Await EndSlideShowWithSaveDataAsync(False)
            If _ExitButtonPressed Then
                ForceClose()
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(ProcessLaterButton_Click))
        Finally
            ' The popup is hidden whether ending the slideshow succeeds or throws.
            HideLongOperationPopup()
        End Try
    End Sub

End Class
End Namespace
