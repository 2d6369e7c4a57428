' Plays a video in a window and feeds a timeline overlay from a data model in step with playback.
' InitializeDataModel must be called before Start, which dereferences the model. Start chooses the
' player, sets the source, wires the handlers, registers each series on the overlay and begins
' playing. When the media opens, the offset resets, the overlay's x-axis is sized to the duration
' and a one-second timer starts. Each tick pushes the data points and voter responses for the
' current millisecond offset onto the overlay, then advances the offset.
Option Explicit On

Imports System.Windows
Imports LoggingLibrary

Public Class VideoReportViewer
    Inherits Window
    Implements IDisposable
    Private _Loger As New Logging("VideoReportViewer")
    Private _DataModel As VideoReportViewerDataModel = Nothing
    Private _UpdateTimerInterval As Integer = 1000
    ''' <summary>
    ''' Timers.Timer raises Elapsed on a thread-pool thread, which is why overlay updates are
    ''' marshalled through the Dispatcher.
    ''' </summary>
    Private _UpdateOverlayTimer As New Timers.Timer(_UpdateTimerInterval)
    ''' <summary>
    ''' Holds the playback offset in milliseconds and grows by 1000 per tick to match the interval,
    ''' so the model is queried at 0, 1000, 2000 and so on.
    ''' </summary>
    Private _UpdateTimerTick As UInt32 = 0
    ''' <summary>
    ''' CallerMemberName fills CallerMessage with the name of the method that called this one.
    ''' </summary>
    Private Sub HandleException(TargetException As Exception, <System.Runtime.CompilerServices.CallerMemberName> Optional CallerMessage As String = "")
        Try
            _Loger.LogException(CallerMessage, TargetException)
        Catch ex As Exception
            _Loger.LogException(CallerMessage, TargetException)
        End Try
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub InitializeDataModel(ByRef dataModel As VideoReportViewerDataModel)
        Try
            _DataModel = dataModel
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub UpdateOverlayTimer_Handled(sender As Object, e As Timers.ElapsedEventArgs)
        Try
            ' Invoke waits until UpdateOverlay finishes, so the offset it reads is taken before
            ' the increment on the next line.
            Dispatcher.Invoke(New Action(Sub() UpdateOverlay(_UpdateTimerTick)))
            _UpdateTimerTick += 1000
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub EndOfVideo_Handled()
        Try
            ' Waits 1250 ms, longer than one 1000 ms interval, before stopping the timer after the
            ' media ends.
            System.Threading.Thread.Sleep(1250)
            _UpdateOverlayTimer.Stop()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Public Sub Start()
        Try
            Media.SelectMediaPlayer(_DataModel.UseWindowsMediaPlayer)
            Media.MediaSource = _DataModel.VideoPath
            ' Remove-then-add keeps single subscriptions if Start runs again; a doubled Elapsed
            ' handler would advance the offset twice per tick.
            RemoveHandler _UpdateOverlayTimer.Elapsed, AddressOf UpdateOverlayTimer_Handled
            AddHandler _UpdateOverlayTimer.Elapsed, AddressOf UpdateOverlayTimer_Handled
            RemoveHandler Media.MediaOpened, AddressOf MediaOpened_Handled
            AddHandler Media.MediaOpened, AddressOf MediaOpened_Handled
            RemoveHandler Media.MediaEnded, AddressOf EndOfVideo_Handled
            AddHandler Media.MediaEnded, AddressOf EndOfVideo_Handled
            For Each series As SeriesInfo In _DataModel.Series
                timelineOverlayObj.AddSeries(series.SeriesTitle, series.SeriesColor)
            Next
            Me.Media.Play()

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Private Sub MediaOpened_Handled()
        Try
            ' Each opening restarts the overlay feed from offset 0.
            _UpdateTimerTick = 0
            Me.timelineOverlayObj.SetMaxXAxisValue(Me.Media.GetDurationInSeconds)
            Me._UpdateOverlayTimer.Start()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub UpdateOverlay(timeInMiliseconds As UInt32)
        Try
            For Each series As DataPointInfo In _DataModel.DataPoints(timeInMiliseconds)
                ' VB's / operator yields a Double, so an offset of 3000 plots at x = 3 seconds.
                timelineOverlayObj.AddDataPoint(series.SeriesTitle, timeInMiliseconds / 1000, series.PointValue)
            Next


            For Each response As ResponseInfo In _DataModel.ResponseInfo(timeInMiliseconds)
                timelineOverlayObj.UpdateVotersInfoGrid(response.KeypadId, response.SelectedOption, response.GroupName)
                timelineOverlayObj.IncrementGroupVotesCount(response.GroupName)
            Next
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Only stops the timer, and any exception is discarded without logging.
            _UpdateOverlayTimer.Stop()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub VideoReportViewer_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' Closing stops playback and the timer so no further ticks try to update the closed
            ' window.
            Media.Stop()
            _UpdateOverlayTimer.Stop()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
