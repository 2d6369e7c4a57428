Imports PollModels

Public Class TextMessageTests

    <Fact>
    Public Sub TextItemsAreSplitOnPunctuationAsWellAsSpaces()
        Dim message As New TextMessage With {.Text = "Yes, (maybe) no"}
        ' Punctuation next to spaces leaves empty items, as between ", (", so these are filtered
        ' out.
        Assert.Equal({"Yes", "maybe", "no"}, message.TextItems(0).Where(Function(item) item <> ""))
    End Sub
End Class
