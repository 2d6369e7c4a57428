''' <summary>
''' Groups three integers: a response answer, its weight and a response count.
''' </summary>
Public Structure Rank
    Dim responseAnswer As Integer
    Dim weight As Integer
    Dim numOfResponses As Integer
End Structure
