' Plain data holder for a session name and its list of election questions.
Imports CloudVoteAPIViewModels
Public Class TownVoteSessionViewModel
    Public SessionName As String
    Public VotingQuestions As List(Of GeneralElectionQuestion)
End Class
