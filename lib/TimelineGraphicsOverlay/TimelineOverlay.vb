Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes

''' <summary>
''' Draws vote values over the time of a video: one line per series, the votes counted per group and
''' the last vote of each voter.
''' </summary>
Public Class TimelineOverlay
    Inherits UserControl

    ''' <summary>
    ''' Points, counts and voters live in the data object; this control keeps only the brushes and
    ''' the visuals built from them.
    ''' </summary>
    Private ReadOnly _Data As New TimelineData
    ''' <summary>
    ''' Keyed by series title; Redraw draws a series in white when its title has no brush, as
    ''' happens when AddDataPoint starts a series before AddSeries is called.
    ''' </summary>
    Private ReadOnly _SeriesBrushes As New Dictionary(Of String, Brush)
    Private ReadOnly _PlotCanvas As New Canvas With {.ClipToBounds = True}
    Private ReadOnly _GroupsText As New TextBlock With {.Foreground = Brushes.White, .Margin = New Thickness(4)}
    Private ReadOnly _VotersText As New TextBlock With {.Foreground = Brushes.White, .Margin = New Thickness(4)}

    Public Sub New()
        Dim layout As New DockPanel
        Dim info As New StackPanel With {.Orientation = Orientation.Horizontal}
        info.Children.Add(_GroupsText)
        info.Children.Add(_VotersText)
        DockPanel.SetDock(info, Dock.Bottom)
        layout.Children.Add(info)
        layout.Children.Add(_PlotCanvas)
        Content = layout
        ' The canvas has no size until layout, so the first real drawing happens here, and each
        ' resize rescales every line.
        AddHandler _PlotCanvas.SizeChanged, Sub() Redraw()
    End Sub

    Public Sub AddSeries(title As String, seriesColor As Brush)
        RunOnUI(Sub()
                    _Data.AddSeries(title)
                    ' Calling this again with an existing title keeps that series' points, because
                    ' TimelineData.AddSeries returns the existing series, and only replaces its
                    ' colour.
                    _SeriesBrushes(title) = seriesColor
                    Redraw()
                End Sub)
    End Sub

    Public Sub AddDataPoint(seriesTitle As String, x As Double, y As Double)
        RunOnUI(Sub()
                    _Data.AddDataPoint(seriesTitle, x, y)
                    Redraw()
                End Sub)
    End Sub

    Public Sub SetMaxXAxisValue(maxValue As Double)
        RunOnUI(Sub()
                    ' Sets the time-axis length directly; later points with a larger time still
                    ' push it further, because TimelineData.AddDataPoint only ever raises it.
                    _Data.MaxXAxisValue = maxValue
                    Redraw()
                End Sub)
    End Sub

    Public Sub IncrementGroupVotesCount(groupName As String)
        RunOnUI(Sub()
                    _Data.IncrementGroupVotesCount(groupName)
                    ' Rebuilds the whole text on each vote, one "group: count" line per group in
                    ' the dictionary's enumeration order.
                    _GroupsText.Text = String.Join(Environment.NewLine, _Data.GroupVotesCount.Select(Function(g) g.Key & ": " & g.Value))
                End Sub)
    End Sub

    Public Sub UpdateVotersInfoGrid(keypadId As String, selectedOption As Integer, groupName As String)
        RunOnUI(Sub()
                    _Data.UpdateVotersInfo(keypadId, selectedOption, groupName)
                    ' Each keypad keeps a single line that is updated in place, so a changed vote
                    ' edits that voter's line instead of adding a new one.
                    _VotersText.Text = String.Join(Environment.NewLine, _Data.Voters.Select(Function(v) v.KeypadId & " (" & v.GroupName & "): " & v.SelectedOption))
                End Sub)
    End Sub

    Public Sub Reset()
        RunOnUI(Sub()
                    ' The brushes dictionary is left alone, so series keep their colours after a
                    ' reset.
                    _Data.Reset()
                    _GroupsText.Text = String.Empty
                    _VotersText.Text = String.Empty
                    Redraw()
                End Sub)
    End Sub

    ''' <summary>
    ''' The callers feed the overlay from timer threads too.
    ''' </summary>
    Private Sub RunOnUI(work As Action)
        ' CheckAccess is True on the thread that owns the control. Other threads go through
        ' Invoke, which blocks until the work has run on the UI thread, so calls from one thread
        ' are applied in order.
        If Dispatcher.CheckAccess() Then
            work()
        Else
            Dispatcher.Invoke(work)
        End If
    End Sub

    ''' <summary>
    ''' Clears and rebuilds every polyline on each change. Each point is scaled by ToArea: with a
    ''' width of 400, MaxXAxisValue 60 and a highest value of 10, the point (30, 5) lands at x 200,
    ''' halfway up the canvas.
    ''' </summary>
    Private Sub Redraw()
        _PlotCanvas.Children.Clear()
        Dim width As Double = _PlotCanvas.ActualWidth
        Dim height As Double = _PlotCanvas.ActualHeight
        ' Before layout, or while collapsed, the canvas has no area, so it stays empty until
        ' SizeChanged brings a real size.
        If width <= 0 OrElse height <= 0 Then Return
        For Each s In _Data.AllSeries
            Dim line As New Polyline With {.StrokeThickness = 2}
            Dim brush As Brush = Nothing
            line.Stroke = If(_SeriesBrushes.TryGetValue(s.Title, brush), brush, Brushes.White)
            For Each p In s.Points
                Dim areaPoint = _Data.ToArea(p.Key, p.Value, width, height)
                line.Points.Add(New Point(areaPoint.Key, areaPoint.Value))
            Next
            _PlotCanvas.Children.Add(line)
        Next
    End Sub

End Class
