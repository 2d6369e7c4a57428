''' <summary>
''' What the timeline overlay shows, kept apart from its drawing: the series of points (time in
''' seconds, value), the length of the time axis, the votes counted per group and the last vote of
''' each voter.
''' </summary>
Public Class TimelineData

    Public Class Series
        Public Property Title As String
        Public ReadOnly Property Points As New List(Of KeyValuePair(Of Double, Double))
    End Class

    Public Class VoterInfo
        Public Property KeypadId As String
        Public Property SelectedOption As Integer
        Public Property GroupName As String
    End Class

    Private ReadOnly _Series As New List(Of Series)
    Private ReadOnly _GroupVotesCount As New Dictionary(Of String, Integer)
    Private ReadOnly _Voters As New List(Of VoterInfo)

    Public Property MaxXAxisValue As Double = 0

    Public ReadOnly Property AllSeries As IList(Of Series)
        Get
            Return _Series
        End Get
    End Property

    Public ReadOnly Property GroupVotesCount As IDictionary(Of String, Integer)
        Get
            Return _GroupVotesCount
        End Get
    End Property

    Public ReadOnly Property Voters As IList(Of VoterInfo)
        Get
            Return _Voters
        End Get
    End Property

    ''' <summary>
    ''' A title that is already there keeps its points.
    ''' </summary>
    Public Function AddSeries(title As String) As Series
        Dim found As Series = FindSeries(title)
        If found Is Nothing Then
            found = New Series With {.Title = title}
            _Series.Add(found)
        End If
        Return found
    End Function

    ''' <summary>
    ''' A point for a series not added yet starts that series. The time axis grows to the latest point.
    ''' </summary>
    Public Sub AddDataPoint(seriesTitle As String, x As Double, y As Double)
        AddSeries(seriesTitle).Points.Add(New KeyValuePair(Of Double, Double)(x, y))
        If x > MaxXAxisValue Then MaxXAxisValue = x
    End Sub

    Public Function FindSeries(title As String) As Series
        Return _Series.FirstOrDefault(Function(s) s.Title = title)
    End Function

    Public Sub IncrementGroupVotesCount(groupName As String)
        Dim count As Integer = 0
        _GroupVotesCount.TryGetValue(groupName, count)
        _GroupVotesCount(groupName) = count + 1
    End Sub

    ''' <summary>
    ''' One row per voter: a later vote of the same keypad replaces its row.
    ''' </summary>
    Public Sub UpdateVotersInfo(keypadId As String, selectedOption As Integer, groupName As String)
        Dim voter As VoterInfo = _Voters.FirstOrDefault(Function(v) v.KeypadId = keypadId)
        If voter Is Nothing Then
            voter = New VoterInfo With {.KeypadId = keypadId}
            _Voters.Add(voter)
        End If
        voter.SelectedOption = selectedOption
        voter.GroupName = groupName
    End Sub

    ''' <summary>
    ''' The highest value of all points, never below 1, so the value axis has a height.
    ''' </summary>
    Public Function MaxYAxisValue() As Double
        Dim maxY As Double = 1
        For Each s In _Series
            For Each p In s.Points
                If p.Value > maxY Then maxY = p.Value
            Next
        Next
        Return maxY
    End Function

    ''' <summary>
    ''' Where a point falls on an area of the given size: time runs left to right over the time
    ''' axis, the value bottom to top.
    ''' </summary>
    Public Function ToArea(x As Double, y As Double, width As Double, height As Double) As KeyValuePair(Of Double, Double)
        Dim maxX As Double = If(MaxXAxisValue > 0, MaxXAxisValue, 1)
        Return New KeyValuePair(Of Double, Double)(x / maxX * width, height - y / MaxYAxisValue() * height)
    End Function

    ''' <summary>
    ''' Series titles and colours stay; points, counts and voters go.
    ''' </summary>
    Public Sub Reset()
        For Each s In _Series
            s.Points.Clear()
        Next
        _GroupVotesCount.Clear()
        _Voters.Clear()
    End Sub

End Class
