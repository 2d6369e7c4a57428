Imports EZVOTEConnect

''' <summary>
''' The settings view of the home window works through MainWindowViewModel: its base type buttons
''' pass "1" to "4" to UpdateBaseTypeCommand, and its keypad range boxes feed UpdateBaseKeypadRangeCommand.
''' </summary>
Public Class HomeSettingsTests

    <Fact>
    Public Sub BaseTypePickedIsTheOneDetectedAndABadKeypadRangeIsRefused()
        Dim settings As New MainWindowViewModel()

        settings.UpdateBaseTypeCommand.Execute("2")
        ' CurrentBaseType reads back the type base detection is given (CommonComponents.BaseTypeToDetect).
        Assert.Equal("2", settings.CurrentBaseType)

        ' From above To, or outside 1..9999: UPDATE BASE stays off.
        settings.KeyIDMin = "50"
        settings.KeyIDMax = "10"
        Assert.False(settings.UpdateBaseKeypadRangeCommand.CanExecute(Nothing))
        settings.KeyIDMax = "10000"
        Assert.False(settings.UpdateBaseKeypadRangeCommand.CanExecute(Nothing))
        settings.KeyIDMax = "100"
        Assert.True(settings.UpdateBaseKeypadRangeCommand.CanExecute(Nothing))
    End Sub

    <Fact>
    Public Sub NoBaseStaysSelectedOnceTheBasesAreDisconnected()
        Dim settings As New MainWindowViewModel()
        settings.SelectedBase = New BaseInfo With {.BaseID = 3, .BaseType = "MyVote"}

        ' Closing the settings view disconnects every base; the next detection selects afresh.
        settings.OnClosingSettingsViewAsync().Wait()

        Assert.Null(settings.SelectedBase)
    End Sub
End Class
