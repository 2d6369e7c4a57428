Imports System.ComponentModel

''' <summary>
''' One keypad press or web vote. PollID is the poll it was committed to (0 while it waits to be
''' committed).
''' </summary>
<Serializable()>
Public Class Response
    Public Property Id As Guid = Guid.NewGuid()
    Public Property SessionKey As String = String.Empty
    Public Property PollID As Integer
    Public Property ParticipantKey As String = String.Empty
    Public Property KeypadID As String = String.Empty
    Public Property KeypadSerialNumber As String = String.Empty
    Public Property SelectedAnswerOrdinal As Integer
    Public Property RecordedDateTime As Date = Now
    Public Property VideoTime As Double
    ''' <summary>
    ''' The answers the keypad gave before on a multi-vote slide.
    ''' </summary>
    Public Property ResponseHistory As New List(Of Integer)
    ''' <summary>
    ''' The participant group the response was given in (election group voting).
    ''' </summary>
    Public Property GroupName As String = String.Empty

    ''' <summary>
    ''' The responses of a game session (ARModels) as poll responses.
    ''' </summary>
    Public Shared Function ConvertARResponses(ByVal TargetARResponses As IEnumerable(Of ARModels.Response)) As BindingList(Of Response)
        Dim Result As New BindingList(Of Response)
        If TargetARResponses Is Nothing Then Return Result
        For Each ARResponse As ARModels.Response In TargetARResponses
            Result.Add(New Response With {.ParticipantKey = ARResponse.ParticipantKey,
                                          .KeypadID = CStr(ARResponse.KeypadID),
                                          .SelectedAnswerOrdinal = ARResponse.SelectedAnswerOrdinal,
                                          .RecordedDateTime = ARResponse.RecordedDateTime})
        Next
        Return Result
    End Function
End Class
