Imports ScholarGameAppControlLibrary

''' <summary>
''' The game settings below the screens that load under Mono. The view models that hold the board
''' tiles, the team scores and the leader board keep WPF types (Visibility, brushes, ListBox,
''' ScoreWriter) in their fields, so Mono cannot load them.
''' </summary>
Public Class GameSettingsTests

    <Fact>
    Public Sub NewGameOffersTenTeamSlotsOfWhichTheFirstTwoPlay()
        ' StartGame makes a team of each enabled slot, named by the slot or "Team <ordinal>".
        Dim settings As New SessionSettingsViewModel

        Assert.Equal(GameBoardStyle.GameBoardStyleEnumeration._4x4, settings.GameBoardStyle)
        Assert.Equal(Enumerable.Range(1, 10), settings.TeamConfigurationViewModels.Select(Function(t) t.Ordinal))
        Assert.Equal({"Team 1", "Team 2"}, settings.TeamConfigurationViewModels.Where(Function(t) t.IsEnabled).Select(Function(t) t.TeamName))
    End Sub

    <Fact>
    Public Sub ThemeTakesItsMediaFromItsFolderAndDropsTheSoundsWhenTheyAreOff()
        ' LoadThemes gives each theme its folder with a trailing backslash and the game's sound setting.
        Dim standard As New Theme With {.Name = "Standard", .ThemeFolderPath = "Themes\Standard\"}

        Assert.Equal("Themes\Standard\GameBackground.wmv", standard.GameBackgroundVideoSource)
        Assert.Equal("Themes\Standard\ScoresRevealing.wav", standard.SlideScoresRevealingSoundSource)

        standard.SoundsEnabled = False
        Assert.Equal("", standard.SlideScoresRevealingSoundSource)
        Assert.Equal("Themes\Standard\WinnersBackground.wmv", standard.WinnersBackgroundVideoSource)
    End Sub

End Class
