Imports CSVLibrary
Imports EZVOTEConnect

''' <summary>
''' The presenter's participant list: a "keypad,tag" CSV file read as the import reads it, and the
''' keypad IDs checked by the program's ParticipantValidationManager as the set-up view checks them
''' (keypad expression from the template settings, the list already loaded).
''' </summary>
Public Class ParticipantListTests

    Private Shared Function Participant(keypad As String, tag As String) As ParticipantViewModel
        Return New ParticipantViewModel With {.DisplayParticipantKey = keypad, .ParticipantKey = keypad, .ParticipantTag = tag}
    End Function

    <Fact>
    Public Sub ImportedListIsReadAndKeypadIdsAreCheckedAgainstItAndTheExpression()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' Exported as the election set-up list exports it, a second time to the same file.
        For export = 1 To 2
            Dim exported As New CSVFile With {.Path = folder, .FileName = "participants.csv"}
            exported.Records.AddRange({"KP1001,Ann", "KP1002,Bob", "no tag here"})
            exported.SaveRecordsAsFile(True)
        Next

        Dim records = New CSVFile With {.Path = folder, .FileName = "participants.csv"}.LoadRecordsFromFile(False)
        ' Only "keypad,tag" rows become participants.
        Dim imported As New ObservableCollection(Of ParticipantViewModel)(
            records.Select(Function(line) line.Split(","c)).Where(Function(row) row.Length = 2).Select(Function(row) Participant(row(0), row(1))))
        Assert.Equal({"KP1001", "KP1002"}, imported.Select(Function(p) p.DisplayParticipantKey))

        Dim validator As New ParticipantValidationManager With {.KeypadValidationExpression = "KP$*4*$", .Participants = imported}
        Assert.Equal("KP", validator.KeypadSnPrefix)

        Dim message As String = Nothing
        Assert.True(validator.IsValidKeypadId("kp1003", False, message))
        Assert.Equal(String.Empty, message)
        ' Already on the list (any case), too short, another prefix, blank.
        Assert.False(validator.IsValidKeypadId("kp1002", False, message))
        Assert.Contains("duplicate", message)
        ' Unless it is the participant being edited, already on the list once.
        Assert.True(validator.IsValidKeypadId("kp1002", True, message))
        Assert.False(validator.IsValidKeypadId("KP103", False, message))
        Assert.Equal("Incorrect value for this field. Please scan again, or enter a value as 'KPXXXX'", message)
        Assert.False(validator.IsValidKeypadId("AB1003", False, message))
        Assert.False(validator.IsValidKeypadId(" ", False, message))
        Assert.Equal("This field cannot be left blank", message)
    End Sub

    <Fact>
    Public Sub WithoutAnExpressionAnyNewKeypadIdPassesAndLateComersCountOnlyWhenRepeated()
        Dim validator As New ParticipantValidationManager With {
            .Participants = New ObservableCollection(Of ParticipantViewModel) From {Participant("100", "Ann")},
            .LateComers = New ObservableCollection(Of ParticipantViewModel) From {Participant("200", "Cy")}}

        Assert.True(validator.IsValidKeypadId("12345"))
        ' A late comer being added is itself on the late-comer list once; twice is a duplicate.
        Assert.True(validator.IsValidKeypadId("200"))
        validator.LateComers.Add(Participant("200", "Dee"))
        Assert.False(validator.IsValidKeypadId("200"))
        Assert.False(validator.IsValidKeypadId("100"))
    End Sub

    <Fact>
    Public Sub WhenEmptyValuesAreAllowedABlankTagAndABlankKeypadIdPass()
        Dim validator As New ParticipantValidationManager With {
            .AllowEmptyKeypadTag = True, .AllowedCharactersInTag = "an_",
            .Participants = New ObservableCollection(Of ParticipantViewModel) From {Participant("100", "Ann")}}

        Dim message As String = Nothing
        Assert.True(validator.IsValidKeypadTag("", False, message))
        Assert.Equal(String.Empty, message)
        Assert.True(validator.IsValidKeypadId("", False, message))
        ' The allowed characters still apply to a tag that is not blank.
        Assert.False(validator.IsValidKeypadTag("A b", False, message))
    End Sub
End Class
