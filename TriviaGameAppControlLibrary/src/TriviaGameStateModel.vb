''' <summary>
''' The kinds of slide on the trivia board. The board's markup names RoundInfoSlide: a tile of that
''' kind spans four rows.
''' </summary>
Public Class TriviaGameStateModel
    Public Enum TriviaSlideTypes
        RoundInfoSlide
    End Enum
End Class
