' Collects timed votes and plots them on the viewer's graphics overlay as the media plays, one
' tick per second. AddDataPoint files each vote into _DataPool under its time tick. A one-second
' timer calls UpdateOverlay for the current tick and then advances _TimeTick, so each tick's votes
' are plotted as per-group averages plus an "Average" series. When the media ends,
' StopUpdateOverlay stops the timer, and FinishUpdatingOverlay plots the pooled votes for the
' current and later ticks and logs earlier ones as missed. _PoolLock guards adds to and removals
' from the pool, since Elapsed is raised on a worker thread.
Imports System.Collections.Concurrent
Imports System.Timers
Imports LoggingLibrary


Public Class TimelineOverlay
    Private _SlideShowViewerControl As SlideShowViewerControl = Nothing
    ''' <summary>
    ''' Fires every 1000 ms, so one _TimeTick equals one second of timeline.
    ''' </summary>
    Private _Timer As New Timer(1000)
    Private _TimeTick As UInt32 = 0
    ''' <summary>
    ''' Maps a time tick to its votes, each stored as (group name, vote value, keypad id) by
    ''' AddDataPoint.
    ''' </summary>
    Private _DataPool As New ConcurrentDictionary(Of UInt32, List(Of Tuple(Of String, Int32, String)))
    Private _Loger As New Logging("Timeline Overlay")
    Private ReadOnly _PoolLock As New Object()

    Public Sub New(ByRef slideViewer As SlideShowViewerControl)
        _SlideShowViewerControl = slideViewer
        ' Removing before adding keeps repeated wiring from stacking duplicate subscriptions; the
        ' same pattern is used for the timer.
        RemoveHandler _SlideShowViewerControl.MediaPlayer.EndOfMedia, AddressOf EndOfVideo_Handler
        AddHandler _SlideShowViewerControl.MediaPlayer.EndOfMedia, AddressOf EndOfVideo_Handler

        RemoveHandler _Timer.Elapsed, AddressOf TimerElapsed
        AddHandler _Timer.Elapsed, AddressOf TimerElapsed

    End Sub

    Private Sub EndOfVideo_Handler()
        StopUpdateOverlay()
    End Sub

    Private Sub UpdateOverlay()

        Try
            Dim votesList As List(Of Tuple(Of String, Int32, String)) = Nothing
            ' Per group, holds (sum of vote values, vote count) for the tick being plotted.
            Dim groupsFinalWeight As ConcurrentDictionary(Of String, Tuple(Of Integer, Integer)) = New ConcurrentDictionary(Of String, Tuple(Of Integer, Integer))
            Dim itemFromFinalDic As Tuple(Of Integer, Integer) = Nothing
            Dim updatedItem As Tuple(Of Integer, Integer) = Nothing
            Dim groupAverage As Double = 0
            Dim currentPointAverage As Double = 0
            ' The tick is copied once so the log, the pool removal and the plotted points all use
            ' the same value.
            Dim lastTimeTick As UInt32 = _TimeTick

            _Loger.LogInformation("UpdateOverlay", "Update overlay: at timetick: " & lastTimeTick)

            ' The tick is taken out of the pool before plotting so FinishUpdatingOverlay neither
            ' plots it again nor logs it as missed, and no vote can be added to it while plotting.
            Dim removed As Boolean
            SyncLock _PoolLock
                removed = _DataPool.TryRemove(lastTimeTick, votesList)
            End SyncLock
            If removed Then

                _Loger.LogInformation("UpdateOverlay", "updating overlay... votes count: " & votesList.Count)


                For Each vote In votesList


                    itemFromFinalDic = Nothing
                    If groupsFinalWeight.TryGetValue(vote.Item1, itemFromFinalDic) Then

                        ' Tuples are immutable, so the running total is replaced with a new (sum +
                        ' value, count + 1) pair.
                        updatedItem = New Tuple(Of Integer, Integer)(itemFromFinalDic.Item1 + vote.Item2, itemFromFinalDic.Item2 + 1)
                        groupsFinalWeight.TryRemove(vote.Item1, Nothing)
                        groupsFinalWeight.TryAdd(vote.Item1, updatedItem)
                    Else
                        groupsFinalWeight.TryAdd(vote.Item1, New Tuple(Of Integer, Integer)(vote.Item2, 1))
                    End If

                    ' Each vote also updates the voters grid and its group's vote count, in
                    ' addition to the averages plotted below.
                    _SlideShowViewerControl.graphicsOverlayObj.UpdateVotersInfoGrid(vote.Item3, vote.Item2, vote.Item1)
                    _SlideShowViewerControl.graphicsOverlayObj.IncrementGroupVotesCount(vote.Item1)
                Next

                ' calculate the average vote value of each group and of all groups
                groupAverage = 0
                For Each item In groupsFinalWeight
                    ' VB's "/" divides as floating point. For example, group A with votes 3 and 5
                    ' holds (8, 2) and plots 4.
                    currentPointAverage = item.Value.Item1 / item.Value.Item2
                    groupAverage += currentPointAverage
                    _SlideShowViewerControl.graphicsOverlayObj.AddDataPoint(item.Key, lastTimeTick, currentPointAverage)
                Next
                If groupsFinalWeight.Count > 0 Then
                    ' The "Average" point is the mean of the group averages, not of all votes.
                    ' With A at 4 and B at 2 from a single vote, it plots 3, not 10/3.
                    _SlideShowViewerControl.graphicsOverlayObj.AddDataPoint("Average", lastTimeTick, groupAverage / groupsFinalWeight.Count)
                End If
                groupsFinalWeight.Clear()




            End If

        Catch ex As Exception
            _Loger.LogException("UpdateOverlayAsync", ex)
        End Try

    End Sub

    ' at the video's end, loop all DataPool dictionary items and update the overlay - this function is not concerned with timer
    ' votes whose time tick has already passed during the slideshow are logged as missed, with their time tick and votes count
    Private Sub FinishUpdatingOverlay()

        Try
            Dim votesList As List(Of Tuple(Of String, Int32, String)) = Nothing
            Dim groupsFinalWeight As ConcurrentDictionary(Of String, Tuple(Of Integer, Integer)) = New ConcurrentDictionary(Of String, Tuple(Of Integer, Integer))
            Dim itemFromFinalDic As Tuple(Of Integer, Integer) = Nothing
            Dim updatedItem As Tuple(Of Integer, Integer) = Nothing
            Dim poolItem As KeyValuePair(Of UInt32, List(Of Tuple(Of String, Int32, String))) = Nothing
            Dim groupAverage As Double = 0
            Dim currentPointAverage As Double = 0


            ' Enumerating a ConcurrentDictionary while removing from it is allowed; each entry is
            ' taken out under the lock just as in UpdateOverlay.
            For Each poolItem In _DataPool

                votesList = Nothing
                SyncLock _PoolLock
                    _DataPool.TryRemove(poolItem.Key, votesList)
                End SyncLock
                ' Skips ticks already taken by UpdateOverlay, whose removal may have happened
                ' after the enumeration saw the key.
                If votesList Is Nothing Then Continue For

                ' Ticks at or after the current tick are plotted at their own tick; earlier ones
                ' are only logged.
                If poolItem.Key >= _TimeTick Then

                    For Each vote In votesList


                        itemFromFinalDic = Nothing
                        If groupsFinalWeight.TryGetValue(vote.Item1, itemFromFinalDic) Then

                            updatedItem = New Tuple(Of Integer, Integer)(itemFromFinalDic.Item1 + vote.Item2, itemFromFinalDic.Item2 + 1)
                            groupsFinalWeight.TryRemove(vote.Item1, Nothing)
                            groupsFinalWeight.TryAdd(vote.Item1, updatedItem)
                        Else
                            groupsFinalWeight.TryAdd(vote.Item1, New Tuple(Of Integer, Integer)(vote.Item2, 1))
                        End If

                        _SlideShowViewerControl.graphicsOverlayObj.UpdateVotersInfoGrid(vote.Item3, vote.Item2, vote.Item1)
                        _SlideShowViewerControl.graphicsOverlayObj.IncrementGroupVotesCount(vote.Item1)
                    Next

                    ' calculate the average vote value of each group and of all groups
                    groupAverage = 0
                    For Each item In groupsFinalWeight
                        currentPointAverage = item.Value.Item1 / item.Value.Item2
                        groupAverage += currentPointAverage
                        _SlideShowViewerControl.graphicsOverlayObj.AddDataPoint(item.Key, poolItem.Key, currentPointAverage)
                    Next
                    If groupsFinalWeight.Count > 0 Then
                        _SlideShowViewerControl.graphicsOverlayObj.AddDataPoint("Average", poolItem.Key, groupAverage / groupsFinalWeight.Count)
                    End If
                    groupsFinalWeight.Clear()
                Else
                    ' The count comes from the enumerated pair; these votes are dropped without
                    ' being plotted.
                    _Loger.LogInformation("FinishUpdatingOverlay", "Vote/Data Point missed during slideshow: at timetick: " & poolItem.Key & " votes count: " & poolItem.Value.Count)
                End If


            Next

            ' Drops any votes added while the loop ran.
            _DataPool.Clear()

        Catch ex As Exception
            _Loger.LogException("FinishUpdatingOverlayAsync", ex)
        End Try


    End Sub

    ''' <summary>
    ''' The tick is processed before it is advanced, so tick 0 is plotted at the first elapse, one
    ''' second after Start.
    ''' </summary>
    Private Sub TimerElapsed(sender As Object, e As ElapsedEventArgs)
        UpdateOverlay()
        _TimeTick += 1
    End Sub

    Public Sub SetMaxXAxisValue()
        ' The overlay's x axis spans the media duration in seconds, matching the one-second ticks.
        _SlideShowViewerControl.graphicsOverlayObj.SetMaxXAxisValue(_SlideShowViewerControl.Media.GetDurationInSeconds)
    End Sub

    Public Function GetTimelineLength() As UInt32
        Return _SlideShowViewerControl.Media.GetDurationInSeconds()
    End Function

    Public Sub AddDataPoint(keypadId As String, groupName As String, pointValue As Integer, timeTick As UInt32)

        Dim votesList As List(Of Tuple(Of String, Int32, String)) = Nothing

        ' Finding or creating the list and appending to it happen under the same lock as
        ' UpdateOverlay's removal. Without it, a vote could be added to a list already taken for
        ' plotting and be lost.
        SyncLock _PoolLock
            If _DataPool.TryGetValue(timeTick, votesList) Then
                votesList.Add(New Tuple(Of String, Int32, String)(groupName, pointValue, keypadId))
            Else
                votesList = New List(Of Tuple(Of String, Int32, String))
                votesList.Add(New Tuple(Of String, Int32, String)(groupName, pointValue, keypadId))
                _DataPool.TryAdd(timeTick, votesList)
            End If
        End SyncLock

    End Sub

    Public Sub AddSeries(title As String, seriesColor As Windows.Media.Brush)
        _SlideShowViewerControl.graphicsOverlayObj.AddSeries(title, seriesColor)
    End Sub

    Public Sub Show()
        _SlideShowViewerControl._slideShowViewerModel.ShowTimelineGraphicsOverlay = True
    End Sub

    Public Sub Start()
        ' The "Average" series is added before the timer starts, so the overlay has it when
        ' UpdateOverlay adds "Average" points.
        AddSeries("Average", Windows.Media.Brushes.White)
        _Timer.Start()
        _SlideShowViewerControl._slideShowViewerModel.ShowTimelineGraphicsOverlay = True
    End Sub

    Public Sub Pause()
        ' Only the timer stops; _TimeTick and the pool are kept, and AddDataPoint still collects
        ' votes.
        _Timer.Stop()
    End Sub

    Public Sub Hide()
        _SlideShowViewerControl._slideShowViewerModel.ShowTimelineGraphicsOverlay = False
    End Sub

    Public Sub StopUpdateOverlay()
        _Timer.Stop()
        FinishUpdatingOverlay()
    End Sub

    Public Sub Reset()
        ' Clears the drawn overlay and returns the timeline to tick 0 with an empty pool and a
        ' stopped timer.
        _SlideShowViewerControl.graphicsOverlayObj.Reset()
        _TimeTick = 0
        _Timer.Stop()
        _DataPool.Clear()
    End Sub

    Public Sub HideNReset()
        Hide()
        Reset()
    End Sub


End Class
