' Builds a CSV report that compares how the same participants answered two slides of a polling
' session, and handles a few other actions on this window. CreateSlideComparisonReport reads the
' two slides picked in the comparison combo boxes and fetches each poll's raw responses from the
' local poll service. It groups the first-poll participants by answer, cross-tabulates their
' second-poll answers into a matrix, and writes totals, percentages and changed/unchanged counts
' before prompting for a save location. AnswerOrdinalToLabel supplies the report's row labels, and
' LoadTestResponses builds fixed response lists of the kind the service returns. The button
' methods delete the single selected session and refresh the list, or open the subscription page.
#Region "Option/Impports Block"

Option Explicit On
Option Strict On

Imports PollServiceLibrary
Imports SubscriptionModels
Imports CloudVoteAPIViewModels
Imports CloudVoteAPIClientLibrary
Imports PelbeTec.GlassMessageBox
Imports System.ComponentModel
Imports PollModels
Imports CSVLibrary
Imports ListViewerControl
Imports System.IO

#End Region

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window



#Region "Methods - Utility"

    ''' <summary>
    ''' Writes the report as a list of CSV records in fixed sections: title, session summary, both
    ''' slides with their answers, the comparison table, the cross-tab and the changed/unchanged
    ''' table. Every cell is joined with the comma held in cm, and a leading comma leaves the first
    ''' column empty. Any exception from the lookups, the service calls or the saving goes to
    ''' HandleException, and then nothing is saved.
    ''' </summary>
    Private Sub CreateSlideComparisonReport(ByVal targetSession As Session)

        Try

            Dim targetCSV As New CSVFile
            Dim rec As String = String.Empty
            Dim cm As String = ","

            'add title
            targetCSV.Records.Add("Compare Two Polls")
            targetCSV.Records.Add("")

            'add summary
            targetCSV.Records.Add(cm & targetSession.SessionName)
            targetCSV.Records.Add(cm & targetSession.LastModifiedDate)

            'list slide1 and get the answers
            Dim s1 As Slide = CType(SlideComparisonReportFirstSlideComboBox.SelectedValue, Slide)
            ' The ordinal is made zero-based here and has one added back when printed, so the
            ' header shows the slide's own PollOrdinal.
            Dim s1pNum As Integer = s1.PollOrdinal - 1
            targetCSV.Records.Add("")
            targetCSV.Records.Add("Poll " & CStr(s1pNum + 1) & cm & "Slide " & CStr(s1.SlideOrdinal) & cm & s1.Question.QuestionText)

            For Each ans In s1.Question.Answers
                targetCSV.Records.Add(cm & ans.AnswerLabel & cm & ans.AnswerText)
            Next

            'list slide2 and get the answers
            Dim s2 As Slide = CType(SlideComparisonReportSecondSlideComboBox.SelectedValue, Slide)
            Dim s2PNum As Integer = s2.PollOrdinal - 1
            targetCSV.Records.Add("")
            targetCSV.Records.Add("Poll " & CStr(s2PNum + 1) & cm & "Slide " & CStr(s2.SlideOrdinal) & cm & s2.Question.QuestionText)

            For Each ans In s2.Question.Answers
                targetCSV.Records.Add(cm & ans.AnswerLabel & cm & ans.AnswerText)
            Next

            'load the responses from each question
            Dim newList As New List(Of List(Of String))
            ' VB array bounds are upper indices, so this matrix runs 0..Count on each axis. Cell
            ' (y, z) counts participants who chose first-poll answer y+1 and second-poll answer
            ' z+1.
            Dim newArray(s1.Question.Answers.Count, s2.Question.Answers.Count) As Integer

            'load the response collection
            'note that the responses are held in staggered array location starting at 0, not 1 like everything else
            Dim x As Integer = 1

            ' This creates ten participant lists, one for each first-poll answer ordinal 1 to 10
            ' at index ordinal-1. A first-poll response with an ordinal outside that range raises
            ' an index error, and that error ends the report through the Catch.
            Do Until x > 10
                If True Then
                    Dim tempL As New List(Of String)
                    newList.Add(tempL)
                End If
                x = x + 1
            Loop

            'get poll responses
            Dim s1Responses As BindingList(Of Response) = _MyLocalPollService.GetPollResponsesFromDataStore(MyLocalCredential.SubscriptionKey, CStr(MyLocalCredential.WebAppID), targetSession.SessionKey, s1.PollOrdinal, Slide.ResponseCollectionTypeEnumeration.RawResponses, False)
            Dim s2Responses As BindingList(Of Response) = _MyLocalPollService.GetPollResponsesFromDataStore(MyLocalCredential.SubscriptionKey, CStr(MyLocalCredential.WebAppID), targetSession.SessionKey, s2.PollOrdinal, Slide.ResponseCollectionTypeEnumeration.RawResponses, False)

            ' This buckets each first-poll participant key by the answer chosen. A key recorded
            ' under two answers lands in both lists and is later counted in both rows.
            For Each s1r In s1Responses
                newList(s1r.SelectedAnswerOrdinal - 1).Add(s1r.ParticipantKey)
            Next

            'count the elements of the responses
            Dim changedCounts(s2.Question.Answers.Count) As Integer
            Dim unchangedCounts(s2.Question.Answers.Count) As Integer
            ' Each second-poll response is matched against every first-poll list. A participant
            ' with no first-poll response is left out of every count below, so all totals cover
            ' only people who answered both polls.
            For Each r In s2Responses

                For y = 0 To s1.Question.Answers.Count - 1
                    If newList(y).Contains(r.ParticipantKey) Then
                        Dim rAns As Integer = r.SelectedAnswerOrdinal - 1
                        newArray(y, rAns) = newArray(y, rAns) + 1

                        ' A response counts as unchanged when the answer has the same ordinal in
                        ' both polls. This assumes the two slides' answers line up by ordinal.
                        ' Both tallies are indexed by the second-poll answer.
                        If y = rAns Then
                            unchangedCounts(rAns) = unchangedCounts(rAns) + 1
                        Else
                            changedCounts(rAns) = changedCounts(rAns) + 1
                        End If

                    End If
                Next
            Next

            'sum of totals poll 2 broken out by poll 1
            Dim bTots(s1.Question.Answers.Count) As Integer
            Dim yTots As Integer = 0
            For y = 0 To s1.Question.Answers.Count - 1
                For z = 0 To s2.Question.Answers.Count - 1
                    bTots(y) = bTots(y) + newArray(y, z)
                    yTots = yTots + newArray(y, z)
                Next
            Next

            'sum of poll 1 broken out by poll 2
            Dim bTots2(s2.Question.Answers.Count) As Integer
            Dim yTots2 As Integer = 0
            For y = 0 To s2.Question.Answers.Count - 1
                For z = 0 To s1.Question.Answers.Count - 1
                    bTots2(y) = bTots2(y) + newArray(z, y)
                    yTots2 = yTots2 + newArray(z, y)
                Next
            Next

            'comparison header
            targetCSV.Records.Add("")
            targetCSV.Records.Add("Comparison")
            rec = cm & cm & "Poll 1" & cm & cm & "Poll 2" & cm & cm & "Change"
            targetCSV.Records.Add(rec)

            ' Rows follow the first slide's answers, and both tallies are indexed by
            ' AnswerOrdinal-1. Traced with LoadTestResponses' data, answer A gives 3, 30%, 5, 50%,
            ' +2, 20%. Change is poll-2 count minus poll-1 count, expressed as a share of yTots2.
            ' If no one answered both polls, the totals are zero and each Double division prints
            ' as NaN%.
            For Each ans In s1.Question.Answers
                rec = cm & ans.AnswerLabel 'label of answer
                rec = rec & cm & bTots(ans.AnswerOrdinal - 1) 'number of responses for poll 1
                rec = rec & cm & Math.Round(((CDbl(bTots(ans.AnswerOrdinal - 1)) / CDbl(yTots)) * 100), 1) & "%" 'percent of responses for poll 1
                rec = rec & cm & bTots2(ans.AnswerOrdinal - 1) 'number of responses for poll 2
                rec = rec & cm & Math.Round(((CDbl(bTots2(ans.AnswerOrdinal - 1)) / CDbl(yTots2)) * 100), 1) & "%" 'percent of responses for poll 2
                rec = rec & cm & CStr(bTots2(ans.AnswerOrdinal - 1) - bTots(ans.AnswerOrdinal - 1)) 'change for number of responses 
                ' The change percent is taken against the total, not against the poll-1 count: 2
                ' of 10 gives 20%.
                rec = rec & cm & Math.Round(((CDbl(bTots2(ans.AnswerOrdinal - 1) - bTots(ans.AnswerOrdinal - 1)) / CDbl(yTots2)) * 100), 1) & "%" 'percent change for responses
                targetCSV.Records.Add(rec)
            Next
            targetCSV.Records.Add(cm & "Total" & cm & CStr(yTots) & cm & cm & CStr(yTots2))


            'poll 2 responses by poll 1
            targetCSV.Records.Add("")
            targetCSV.Records.Add("Poll 2 Responses - Broken-out by Answer Selected in Poll 1")
            Dim h2 As String = ""
            For Each ans In s2.Question.Answers
                h2 = h2 & cm & ans.AnswerLabel & " (Poll 2)" & cm
            Next
            targetCSV.Records.Add(cm & h2)

            Dim q2 As String = ""
            ' Each row lists count and percent pairs for every second-poll answer, for one
            ' first-poll answer. The row label comes from the ordinal, not from the slide's
            ' AnswerLabel.
            For y = 0 To s1.Question.Answers.Count - 1
                For z = 0 To s2.Question.Answers.Count - 1
                    q2 = q2 & newArray(y, z) & cm
                    q2 = q2 & Math.Round(((CDbl(newArray(y, z)) / CDbl(yTots2)) * 100), 1) & "%" & cm
                Next
                targetCSV.Records.Add(cm & AnswerOrdinalToLabel(y + 1) & " (Poll 1)" & cm & q2)
                q2 = ""
            Next

            'unchanged responses
            targetCSV.Records.Add("")
            targetCSV.Records.Add("Poll 2 Responses - Changed/Unchanged from Poll 1")
            Dim u2 As String = ""

            For Each ans In s2.Question.Answers
                u2 = u2 & cm & ans.AnswerLabel & " (Poll 2)" & cm
            Next
            targetCSV.Records.Add(cm & u2 & cm & "Total")
            u2 = ""
            Dim uTots As Integer = 0
            ' Traced with LoadTestResponses' data: unchanged counts per second-poll answer are 2,
            ' 1, 1, totalling 4 (40% of 10). The changed counts are 3, 2, 1, totalling 6, so the
            ' two totals always add up to yTots2.
            For z = 0 To s2.Question.Answers.Count - 1
                u2 = u2 & unchangedCounts(z) & cm
                u2 = u2 & Math.Round(((CDbl(unchangedCounts(z)) / CDbl(yTots2)) * 100), 1) & "%" & cm
                uTots = uTots + unchangedCounts(z)
            Next
            u2 = u2 & uTots & cm & Math.Round(((CDbl(uTots) / CDbl(yTots2)) * 100), 1) & "%"
            targetCSV.Records.Add(cm & "Unchanged" & cm & u2)

            'changed responses
            Dim z2 As String = ""
            Dim zTots As Integer = 0
            For z = 0 To s2.Question.Answers.Count - 1
                z2 = z2 & changedCounts(z) & cm
                z2 = z2 & Math.Round(((CDbl(changedCounts(z)) / CDbl(yTots2)) * 100), 1) & "%" & cm
                zTots = zTots + changedCounts(z)
            Next
            z2 = z2 & zTots & cm & Math.Round(((CDbl(zTots) / CDbl(yTots2)) * 100), 1) & "%"
            targetCSV.Records.Add(cm & "Changed" & cm & z2)

            ' The prompt must run before FolderPath and FileNameWithExtension are read, because
            ' the file location comes from the user's choice.
            Dim rps As New ReportFileSettings
            rps.PromptUserForOutputFileFullPathName(".csv")
            targetCSV.Path = rps.FolderPath
            targetCSV.FileName = rps.FileNameWithExtension
            targetCSV.SaveRecordsAsFile(False)

        Catch ex As Exception
            HandleException(ex, "CreateSlideComparisonReport()")
        End Try

    End Sub

    ''' <summary>
    ''' Maps ordinals 1 to 10 to the labels A. to J. Any other ordinal falls through the Select and
    ''' returns an empty string.
    ''' </summary>
    Private Function AnswerOrdinalToLabel(ByVal targetOrdinal As Integer) As String

        Dim answerLabelPrefix As String = String.Empty

        Try

            Select Case targetOrdinal
                Case 1
                    answerLabelPrefix = "A."
                Case 2
                    answerLabelPrefix = "B."
                Case 3
                    answerLabelPrefix = "C."
                Case 4
                    answerLabelPrefix = "D."
                Case 5
                    answerLabelPrefix = "E."
                Case 6
                    answerLabelPrefix = "F."
                Case 7
                    answerLabelPrefix = "G."
                Case 8
                    answerLabelPrefix = "H."
                Case 9
                    answerLabelPrefix = "I."
                Case 10
                    answerLabelPrefix = "J."
            End Select

        Catch ex As Exception
            HandleException(ex, "AnswerOrdinalToLabel()")
        End Try

        Return answerLabelPrefix

    End Function

    ''' <summary>
    ''' Builds fixed response lists for "Poll1" or "Poll2"; any other name returns an empty list.
    ''' Traced through CreateSlideComparisonReport, these lists give participants 000001–000010 in
    ''' both polls and the matrix rows [2,1,0], [1,1,1], [2,1,1]. Participant 000011 answered only
    ''' Poll1 and is dropped from every count.
    ''' </summary>
    Private Function LoadTestResponses(ByVal targetPoll As String) As BindingList(Of PollModels.Response)

        Dim newRList As New BindingList(Of PollModels.Response)

        Try

            Dim rtmp As Response

            Select Case targetPoll

                ' The Poll1 list has eleven participants: ordinal 1 for participants 1–3 and 11,
                ' ordinal 2 for participants 4–6, and ordinal 3 for participants 7–10.
                Case "Poll1"

                    rtmp = New Response
                    rtmp.KeypadID = "1"
                    rtmp.ParticipantKey = "000001"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 1
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "2"
                    rtmp.ParticipantKey = "000002"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 1
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "3"
                    rtmp.ParticipantKey = "000003"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 1
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "4"
                    rtmp.ParticipantKey = "000004"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 2
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "5"
                    rtmp.ParticipantKey = "000005"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 2
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "6"
                    rtmp.ParticipantKey = "000006"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 2
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "7"
                    rtmp.ParticipantKey = "000007"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 3
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "8"
                    rtmp.ParticipantKey = "000008"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 3
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "9"
                    rtmp.ParticipantKey = "000009"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 3
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "10"
                    rtmp.ParticipantKey = "000010"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 3
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "11"
                    rtmp.ParticipantKey = "000011"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 1
                    newRList.Add(rtmp)

                ' The Poll2 list repeats the participant keys 000001–000010 so they match the
                ' Poll1 entries. Participants 1, 2, 5, 8 and 10 chose ordinal 1, participants 3, 4
                ' and 9 chose ordinal 2, and participants 6 and 7 chose ordinal 3.
                Case "Poll2"

                    rtmp = New Response
                    rtmp.KeypadID = "1"
                    rtmp.ParticipantKey = "000001"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 1
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "2"
                    rtmp.ParticipantKey = "000002"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 1
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "3"
                    rtmp.ParticipantKey = "000003"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 2
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "4"
                    rtmp.ParticipantKey = "000004"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 2
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "5"
                    rtmp.ParticipantKey = "000005"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 1
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "6"
                    rtmp.ParticipantKey = "000006"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 3
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "7"
                    rtmp.ParticipantKey = "000007"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 3
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "8"
                    rtmp.ParticipantKey = "000008"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 1
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "9"
                    rtmp.ParticipantKey = "000009"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 2
                    newRList.Add(rtmp)

                    rtmp = New Response
                    rtmp.KeypadID = "10"
                    rtmp.ParticipantKey = "000010"
                    rtmp.RecordedDateTime = Now
                    rtmp.SelectedAnswerOrdinal = 1
                    newRList.Add(rtmp)


            End Select

        Catch ex As Exception
            HandleException(ex, "LoadTestResponses()")
        End Try

        Return newRList

    End Function

#End Region

#Region "Methods - Buttons - Other"

    ''' <summary>
    ''' Deletion runs only when exactly one session is selected. A missing selection and a multiple
    ''' selection both show the same message. The confirmation must be answered Yes before anything
    ''' is removed.
    ''' </summary>
    Private Sub DeleteButton_Click()

        Try

            If PollListViewerControl.SelectedItems IsNot Nothing Then
                If PollListViewerControl.SelectedItems.Count = 1 Then

                    'ask the person if they are sure they want to delete the session
                    If MsgBox("Are you sure you want to perminently delete this session?", vbYesNo) = vbYes Then

                        'get the selected item
                        Dim targetSessionKey As String = String.Empty

                        ' With one item selected, this loop just copies that item's ID. An empty
                        ' ID skips both the delete and the refresh.
                        For Each si In PollListViewerControl.SelectedItems
                            targetSessionKey = si.ID
                        Next

                        If targetSessionKey <> "" Then

                            'delete the session
                            _MyLocalPollService.DeleteLocalPollingSession(MyLocalCredential, targetSessionKey)

                            'refresh collection view
                            DisplayPollSessions()

                        End If

                    End If

                Else
                    MsgBox("Must select a session.")
                End If
            Else
                MsgBox("Must select a session.")
            End If

        Catch ex As Exception
            HandleException(ex, "DeleteButton_Click()")
        End Try

    End Sub


    Private Sub MySubscription_Click()

    End Sub

    ''' <summary>
    ''' Opens the subscription page's fixed address with Process.Start, so the system's default
    ''' handler for that address shows it. A failure to launch goes to HandleException.
    ''' </summary>
    Private Sub LaunchCloudVoteMySubscription()

        Try

            Dim targetExplorerUrl As String = "https://www.polling-service.example/subscription"

            System.Diagnostics.Process.Start(targetExplorerUrl)

        Catch ex As Exception
            HandleException(ex, "LaunchCloudVotePolls()")
        End Try

    End Sub

#End Region


End Class
End Namespace
