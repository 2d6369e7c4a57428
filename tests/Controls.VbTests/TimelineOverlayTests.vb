Imports TimelineGraphicsOverlay

''' <summary>
''' The timeline overlay's data below its drawing (the drawing itself needs WPF, which Mono lacks).
''' </summary>
Public Class TimelineOverlayTests

    <Fact>
    Public Sub PointsLandOnTheAreaByTimeAxisAndHighestValue()
        Dim data As New TimelineData
        data.AddSeries("Average")
        data.AddDataPoint("Average", 5, 2)
        data.AddDataPoint("Group A", 10, 4)

        Assert.Equal({"Average", "Group A"}, data.AllSeries.Select(Function(s) s.Title))
        Assert.Equal(10.0, data.MaxXAxisValue)
        ' Half way along the time axis and half the highest value, on a 200 x 100 area.
        Assert.Equal(New KeyValuePair(Of Double, Double)(100, 50), data.ToArea(5, 2, 200, 100))
    End Sub

    <Fact>
    Public Sub LaterVoteOfAKeypadReplacesItsRowWhileGroupCountsAddUp()
        Dim data As New TimelineData
        data.UpdateVotersInfo("101", 3, "A")
        data.IncrementGroupVotesCount("A")
        data.UpdateVotersInfo("101", 5, "A")
        data.IncrementGroupVotesCount("A")

        Assert.Single(data.Voters)
        Assert.Equal(5, data.Voters(0).SelectedOption)
        Assert.Equal(2, data.GroupVotesCount("A"))
    End Sub

End Class
