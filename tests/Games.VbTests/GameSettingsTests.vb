Imports ScholarGameAppControlLibrary

''' <summary>
''' The game settings below the screens that load under Mono. The view models that hold the board
''' tiles, the team scores and the leader board keep WPF types (Visibility, brushes, ListBox,
''' ScoreWriter) in their fields, so Mono cannot load them.
''' </summary>
Public Class GameSettingsTests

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
