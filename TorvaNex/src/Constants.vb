''' <summary>
''' Holds the fixed message texts reported when a requested question, answer, filter, texting slide
''' or participant ordinal is missing, or when no responses, participants or texting slides exist.
''' It also holds the key strings for tag, first name and last name.
''' </summary>
Module Constants

    Public Const QuestionOrdinal_NotExist_Msg As String = "QuestionOrdinal does not exist"
    Public Const AnswerOrdinal_NotExist_Msg As String = "AnswerOrdinal does not exist"
    Public Const FilterOrdinal_NotExist_Msg As String = "FilterOrdinal does not exist"
    Public Const TextingSlideOrdinal_NotExist_Msg As String = "TextingSlideOrdinal does not exist"
    Public Const ParticipantOrdinal_NotExist_Msg As String = "ParticipantOrdinal does not exist"
    Public Const Responces_NotExist_Msg As String = "No responses found."
    Public Const Participants_NotExist_Msg As String = "No participants found."
    Public Const TextingSlide_NotExist_Msg As String = "No texting slides found."

    Public Const Tag_Key As String = "Tag"
    Public Const FirstName_Key As String = "First Name"
    Public Const LastName_Key As String = "Last Name"

End Module
