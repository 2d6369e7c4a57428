' Loads a polling session into the shared export manager (MyExportManager) before a report is
' built: questions, answer options, the participant keys behind each chosen answer, participant
' details and, for voting reports, voting rules and display settings. Each setup routine walks the
' session's polls, finds each poll's slide, reads the stored responses for that poll and groups
' participant keys by the answer selected. Voting and Custom first call AllData, which stores the
' deduplicated, key-sorted participants in the UniqueParticipants field, and then add values for
' those participants using the same 1-based ordinals. Exceptions go to HandleException, and the
' Boolean routines report them as False.
Imports System.Net.Http
Imports PollModels
Imports CloudVoteAPIClientLibrary
Imports SubscriptionModels
Imports CloudVoteAPIViewModels
Imports EZVOTEConnect.AccountLogin
Imports System.ComponentModel
Imports System.Windows.Threading
Imports ElectionAppControlLibrary
Imports PollDataStore
Imports LockboxManager
Imports PollServiceLibrary
Imports HardwarePollingManager
Imports CustomControlLibrary
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting.Contexts
Imports System.Drawing.Design
Imports ScreenLibrary
Imports WelneVex
Imports TriviaGame
Imports System.Windows.Media.Animation
Imports EZVotePPTXParser
Imports System.Windows.Media.Effects
Imports EZVOTEConnect.CustomMsgBox
Imports CSVLibrary
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.OleDb.OleDbTransaction
Imports System.Data.SqlClient
Imports System.Data.DataTable
Imports System.Data.Common
Imports Newtonsoft.Json
Imports TorvaNex
Imports ListViewerControl
Imports System.Globalization.CultureInfo
Imports TimelineGraphicsOverlay
Imports HardwarePollingManager.Model_Classes

Partial Public Class MainWindow
    Inherits Window

#Region "Data only elements"

    ''' <summary>
    ''' These strings serve two purposes: GetParticipants looks them up as keys in each
    ''' participant's descriptor dictionary, and Voting and Custom use them as descriptor keys in
    ''' the export.
    ''' </summary>
    Private Const FIRST_NAME_LBL As String = "First Name"
    Private Const LAST_NAME_LBL As String = "Last Name"

#End Region

#Region "Export Manager Setup Subs"

    ''' <summary>
    ''' Fills every poll like the other setup routines. For the poll whose PollOrdinal equals
    ''' FilterPollOrdinal, it also copies that poll's answer texts and per-answer participant keys
    ''' into the filter slots. Responses always come from the general poll collection, whatever the
    ''' slide type. Being a Sub, it gives the caller no sign of failure; exceptions are only passed
    ''' to HandleException.
    ''' </summary>
    Private Sub SetupExportManagerData_DataFiltering(ByVal TargetPollingSession As Session, FilterPollOrdinal As Integer)
        Try
            Dim MaxPossibleAnswersAllowed As Integer = 0

            For Each PollObject As Poll In TargetPollingSession.Polls

                ' Slides is indexed by SlideOrdinal - 1, so slide ordinals are 1-based; a poll on
                ' slide 3 reads Slides(2).
                MaxPossibleAnswersAllowed = TargetPollingSession.Slides(PollObject.SlideOrdinal - 1).Question.Answers.Count()
                MyExportManager.SetQuestion(PollObject.PollOrdinal, TargetPollingSession.Slides(PollObject.SlideOrdinal - 1).Question.QuestionText, 0)

                ' One empty list per answer option, added in the order the answers are enumerated.
                ' Position n-1 collects the keys of participants whose SelectedAnswerOrdinal is n.
                Dim AnswerAssociatedUsers = New List(Of List(Of String))
                For Each AnswerOptionObject As PollModels.Answer In TargetPollingSession.Slides(PollObject.SlideOrdinal - 1).Question.Answers

                    MyExportManager.SetAnswerText(PollObject.PollOrdinal, AnswerOptionObject.AnswerOrdinal, AnswerOptionObject.AnswerText)
                    MyExportManager.SetAnswerIsCorrect(PollObject.PollOrdinal, AnswerOptionObject.AnswerOrdinal, AnswerOptionObject.AnswerIsCorrect)
                    MyExportManager.SetAnswerPoints(PollObject.PollOrdinal, AnswerOptionObject.AnswerOrdinal, AnswerOptionObject.AnswerPoints)
                    If PollObject.PollOrdinal = FilterPollOrdinal Then
                        MyExportManager.SetFilterText(AnswerOptionObject.AnswerOrdinal, AnswerOptionObject.AnswerText)
                    End If
                    AnswerAssociatedUsers.Add(New List(Of String))
                Next
                Dim PollResponses As BindingList(Of PollModels.Response) = MyLocalPollService.GetPollResponsesFromDataStore(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, TargetPollingSession.SessionKey, PollObject.PollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.GENERAL_POLL_COLLECTION, False)
                For Each ResponseObject In PollResponses
                    ' Responses whose ordinal is above the answer count are dropped. For example,
                    ' a press of 5 on a 4-answer question is never grouped.
                    If ResponseObject.SelectedAnswerOrdinal <= MaxPossibleAnswersAllowed Then
                        AnswerAssociatedUsers(ResponseObject.SelectedAnswerOrdinal - 1).Add(ResponseObject.ParticipantKey)
                    End If
                Next

                ' Runs to the answer count + 1, but the Count check skips the final pass, because
                ' the list holds exactly one entry per answer. With 4 answers, iCounter 5 fails 4
                ' >= 5. Answers that nobody chose are not sent, so they get no keypad list.
                For iCounter As Integer = 1 To MaxPossibleAnswersAllowed + 1
                    If AnswerAssociatedUsers.Count >= iCounter Then
                        If AnswerAssociatedUsers(iCounter - 1).Count > 0 Then
                            MyExportManager.SetAnswerKeypadSerialNumbers(PollObject.PollOrdinal, iCounter, AnswerAssociatedUsers(iCounter - 1))
                            If PollObject.PollOrdinal = FilterPollOrdinal Then

                                MyExportManager.SetFilterKeypadSerialNumbers(iCounter, AnswerAssociatedUsers(iCounter - 1))
                            End If
                        End If

                    End If
                Next iCounter
            Next

        Catch ex As Exception
            HandleException("MainWindow.SetupExportManagerData_DataFiltering", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Returns False when the session has no participants or when an exception occurs; otherwise it
    ''' returns True. Participants are used in the order the service returns them, without the
    ''' deduplication GetParticipants applies.
    ''' </summary>
    Private Function SetupExportManagerData_GradedResults(ByVal TargetPollingSession As Session) As Boolean
        Dim result As Boolean
        Try
            Dim MaxPossibleAnswersAllowed As Integer = 0
            Dim ActualPollingSessionParticipants As BindingList(Of PollModels.Participant)
            Dim currentOrdinal As Integer
            result = True

            For Each PollObject As Poll In TargetPollingSession.Polls

                'Transfer the answer options from the session to the export manager!
                MaxPossibleAnswersAllowed = TargetPollingSession.Slides(PollObject.SlideOrdinal - 1).Question.Answers.Count()
                MyExportManager.SetQuestion(PollObject.PollOrdinal, TargetPollingSession.Slides(PollObject.SlideOrdinal - 1).Question.QuestionText, 0)

                Dim AnswerAssociatedUsers = New List(Of List(Of String))
                For Each AnswerOptionObject As PollModels.Answer In TargetPollingSession.Slides(PollObject.SlideOrdinal - 1).Question.Answers

                    MyExportManager.SetAnswerText(PollObject.PollOrdinal, AnswerOptionObject.AnswerOrdinal, AnswerOptionObject.AnswerText)
                    MyExportManager.SetAnswerIsCorrect(PollObject.PollOrdinal, AnswerOptionObject.AnswerOrdinal, AnswerOptionObject.AnswerIsCorrect)
                    MyExportManager.SetAnswerPoints(PollObject.PollOrdinal, AnswerOptionObject.AnswerOrdinal, AnswerOptionObject.AnswerPoints)
                    AnswerAssociatedUsers.Add(New List(Of String))
                Next

                ' Question (trivia) slides keep their responses in the trivia collection and every
                ' other slide type uses the general poll collection. AllData makes the same
                ' choice.
                Dim collectionType = PollModels.Slide.ResponseCollectionTypeEnumeration.GENERAL_POLL_COLLECTION
                If TargetPollingSession.Slides(PollObject.SlideOrdinal - 1).SlideType = PollModels.Slide.SlideTypeEnumeration.QUESTION_SLIDE Then
                    collectionType = PollModels.Slide.ResponseCollectionTypeEnumeration.TRIVIA_COLLECTION
                End If

                Dim PollResponses As BindingList(Of PollModels.Response) = MyLocalPollService.GetPollResponsesFromDataStore(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, TargetPollingSession.SessionKey, PollObject.PollOrdinal, collectionType, False)
                For Each ResponseObject In PollResponses
                    If ResponseObject.SelectedAnswerOrdinal <= MaxPossibleAnswersAllowed Then
                        AnswerAssociatedUsers(ResponseObject.SelectedAnswerOrdinal - 1).Add(ResponseObject.ParticipantKey)
                    End If
                Next

                For iCounter As Integer = 1 To MaxPossibleAnswersAllowed + 1
                    If AnswerAssociatedUsers.Count >= iCounter Then
                        If AnswerAssociatedUsers(iCounter - 1).Count > 0 Then
                            MyExportManager.SetAnswerKeypadSerialNumbers(PollObject.PollOrdinal, iCounter, AnswerAssociatedUsers(iCounter - 1))
                        End If

                    End If
                Next iCounter

            Next
            ActualPollingSessionParticipants = MyLocalPollService.GetPollingSessionParticipants(MyLocalCredential, TargetPollingSession.SessionKey)
            ' With no participants the graded report is refused and False is returned. The keypad
            ' label text is still passed to the export manager afterwards.
            If ActualPollingSessionParticipants.Count < 1 Then
                'We do not have any participants, therefore the graded report can never be generated.
                If _MainWindowViewModelObj.ShowStepByStepView = True Then
                    MsgBox("It seems you have not specified a Participant List. We cannot generate this report without it.")
                Else
                    MsgBox("It seems you have not specified a Participant List. We cannot generate this report without it. You can use the Results by Question report instead.")
                End If
                result = False
            Else
                ' Ordinals start at 1 and follow the service's order. Each participant gets only
                ' one descriptor: its tag, keyed by the view model's employee tag label.
                currentOrdinal = 0
                For Each Participant In ActualPollingSessionParticipants
                    currentOrdinal += 1
                    MyExportManager.SetParticipant(currentOrdinal, Participant.ParticipantKey, Participant.Weight)
                    Dim EmployeeTagDescriptor = New KeyValuePair(Of String, String)(_MainWindowViewModelObj.EmployeeTagLabelText, Participant.Tag)
                    MyExportManager.SetParticipantDescriptorValue(currentOrdinal, EmployeeTagDescriptor)
                Next
            End If

            MyExportManager.SetKeypadSnLabelText(_MainWindowViewModelObj.KeypadSNLabelText)
        Catch ex As Exception
            result = False
            HandleException("MainWindow.SetupExportManagerData_GradedResults", ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns True for participant keys longer than 12 characters and False otherwise; a
    ''' 13-character key gives True and a 12-character key gives False. Callers use True to send a
    ''' participant's own descriptor pairs instead of name and tag fields.
    ''' </summary>
    Private Function GetParticipantStatus(ByVal TargetParticipant As PollModels.Participant)
        If TargetParticipant.ParticipantKey.Length > 12 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Loads every poll with its extended question details, then loads participants through
    ''' GetParticipants and stores them in UniqueParticipants, which Voting and Custom read
    ''' afterwards. Returns True on success and False after an exception.
    ''' </summary>
    Private Function SetupExportManagerData_AllData(ByVal TargetPollingSession As Session) As Boolean
        Try

            Dim MaxPossibleAnswersAllowed As Integer = 0
            Dim AllPollingSessionDescriptors As List(Of String)
            Dim currentOrdinal As Integer

            For Each PollObject As Poll In TargetPollingSession.Polls

                'Transfer the answer options from the session to the export manager!
                Dim tempSlide As PollModels.Slide = GetSpecifiedSlide(TargetPollingSession, PollObject.SlideOrdinal)
                MaxPossibleAnswersAllowed = tempSlide.Question.Answers.Count()
                Dim fullQuestionText As String = tempSlide.Question.QuestionText
                Dim countThirdVote As Boolean = tempSlide.Question.Count3rdAnswerVote
                ' For slides marked as resaved, the export's question text has the editor name and
                ' initials appended to it.
                If tempSlide.IsTopicResaved Then
                    fullQuestionText = tempSlide.Question.QuestionText + "[Edited Topic (Editor Name: " + tempSlide.EditorName + " ,initials: " + tempSlide.initials + ")]"
                End If

                ' Besides the text, this passes whether the slide is a motion slide, its
                ' anonymity, both person names, notes, the pre-voted result and whether
                ' third-answer votes count.
                MyExportManager.SetQuestion(PollObject.PollOrdinal, fullQuestionText, 0, tempSlide.SlideType = PollModels.Slide.SlideTypeEnumeration.MOTION_SLIDE, tempSlide.IsAnonymous, tempSlide.MotionPersonName, tempSlide.SecondPersonName, tempSlide.notes, tempSlide.PreVotedResult, countThirdVote)

                Dim AnswerAssociatedUsers = New List(Of List(Of String))
                For Each AnswerOptionObject As PollModels.Answer In tempSlide.Question.Answers

                    MyExportManager.SetAnswerText(PollObject.PollOrdinal, AnswerOptionObject.AnswerOrdinal, AnswerOptionObject.AnswerText)
                    MyExportManager.SetAnswerIsCorrect(PollObject.PollOrdinal, AnswerOptionObject.AnswerOrdinal, AnswerOptionObject.AnswerIsCorrect)
                    MyExportManager.SetAnswerPoints(PollObject.PollOrdinal, AnswerOptionObject.AnswerOrdinal, AnswerOptionObject.AnswerPoints)
                    AnswerAssociatedUsers.Add(New List(Of String))
                Next

                Dim PollResponses As BindingList(Of PollModels.Response)
                Select Case tempSlide.SlideType
                    Case PollModels.Slide.SlideTypeEnumeration.QUESTION_SLIDE
                        PollResponses = MyLocalPollService.GetPollResponsesFromDataStore(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, TargetPollingSession.SessionKey, PollObject.PollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.TRIVIA_COLLECTION, False)
                    Case Else
                        PollResponses = MyLocalPollService.GetPollResponsesFromDataStore(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, TargetPollingSession.SessionKey, PollObject.PollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.GENERAL_POLL_COLLECTION, False)
                End Select

                For Each ResponseObject In PollResponses
                    If ResponseObject.SelectedAnswerOrdinal <= MaxPossibleAnswersAllowed Then
                        AnswerAssociatedUsers(ResponseObject.SelectedAnswerOrdinal - 1).Add(ResponseObject.ParticipantKey)
                    End If
                Next
                For iCounter As Integer = 1 To MaxPossibleAnswersAllowed + 1
                    If AnswerAssociatedUsers.Count >= iCounter Then
                        If AnswerAssociatedUsers(iCounter - 1).Count > 0 Then
                            MyExportManager.SetAnswerKeypadSerialNumbers(PollObject.PollOrdinal, iCounter, AnswerAssociatedUsers(iCounter - 1))
                        End If

                    End If
                Next iCounter
            Next

            ' Assigns the shared field. Voting and Custom later walk this same list, so their
            ' ordinals line up with the ones set here.
            UniqueParticipants = GetParticipants(TargetPollingSession.SessionKey)

            ' The export's descriptor key set is taken from the participant that has the most
            ' descriptors. For example, with participants holding 2 and 5 descriptors, the 5 keys
            ' of the second are used. The result is Nothing when no participant has a descriptor
            ' dictionary.
            AllPollingSessionDescriptors = UniqueParticipants.Where(Function(p) p.Descriptors IsNot Nothing).OrderByDescending(Function(p) p.Descriptors.Count()).FirstOrDefault()?.Descriptors?.Keys.ToList()
            currentOrdinal = 1

            For Each Participant In UniqueParticipants

                Dim status = GetParticipantStatus(Participant)
                MyExportManager.SetParticipant(currentOrdinal, Participant.ParticipantKey, Participant.Weight)

                ' The loop over AllPollingSessionDescriptors runs only when this participant has
                ' at least one descriptor, so that list cannot be Nothing there. The manager's
                ' descriptor keys are cleared and reloaded for every such participant.
                If Participant.Descriptors IsNot Nothing AndAlso Participant.Descriptors.Count() > 0 Then
                    MyExportManager.clearDescriptors()
                    For Each Descriptor In AllPollingSessionDescriptors
                        MyExportManager.AddDescriptor(Descriptor)
                    Next
                End If

                'there is a case where the deassigned keypads are still included in the latest generated CSV file
                'if there is a tag value of "-1" then remove it from the descriptorkey list
                If Participant.Tag = "-1" Then
                    MyExportManager.removeTagDescriptor()
                End If

                ' Participants with long keys and a descriptor dictionary send their own
                ' descriptor pairs. All others send first name, last name and tag under the labels
                ' held by the view model.
                If status AndAlso Participant.Descriptors IsNot Nothing Then
                    For Each Descriptor In Participant.Descriptors
                        MyExportManager.SetParticipantDescriptorValue(currentOrdinal, Descriptor)
                    Next
                Else
                    MyExportManager.SetParticipantDescriptorValue(currentOrdinal, New KeyValuePair(Of String, String)(_MainWindowViewModelObj.FirstName, Participant.FirstName))
                    MyExportManager.SetParticipantDescriptorValue(currentOrdinal, New KeyValuePair(Of String, String)(_MainWindowViewModelObj.LastName, Participant.LastName))
                    MyExportManager.SetParticipantDescriptorValue(currentOrdinal, New KeyValuePair(Of String, String)(_MainWindowViewModelObj.EmployeeTagLabelText, Participant.Tag))
                End If

                ' Ordinals start at 1 and advance after each participant. Voting and Custom reach
                ' the same numbers by starting at 0 and incrementing before use.
                currentOrdinal += 1
            Next

            MyExportManager.SetKeypadSnLabelText(_MainWindowViewModelObj.KeypadSNLabelText)
            Return True
        Catch ex As Exception
            HandleException("MainWindow.SetupExportManagerData_AllData", ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns False if AllData fails or an exception occurs, and True otherwise.
    ''' </summary>
    Private Function SetupExportManagerData_Voting(ByVal TargetPollingSession As Session) As Boolean
        Dim result As Boolean = False
        Try

            ' AllData fills UniqueParticipants, which the loop below reads, so it must run first.
            ' When it fails, False is returned at once; otherwise True once the remaining steps
            ' finish.
            result = SetupExportManagerData_AllData(TargetPollingSession)
            If Not result Then Return result
            Dim currentOrdinal As Integer = 0

            For Each Participant In UniqueParticipants
                currentOrdinal += 1
                Dim status = GetParticipantStatus(Participant)
                ' Long-key participants with descriptors have each pair passed again as a new
                ' KeyValuePair. Everyone else gets their names under the fixed FIRST_NAME_LBL and
                ' LAST_NAME_LBL keys, not under the view-model labels that AllData used.
                If status AndAlso Participant.Descriptors IsNot Nothing Then

                    For Each Desc In Participant.Descriptors
                        MyExportManager.SetParticipantDescriptorValue(currentOrdinal, New KeyValuePair(Of String, String)(Desc.Key, Desc.Value))
                    Next
                Else
                    MyExportManager.SetParticipantDescriptorValue(currentOrdinal, New KeyValuePair(Of String, String)(FIRST_NAME_LBL, Participant.FirstName))
                    MyExportManager.SetParticipantDescriptorValue(currentOrdinal, New KeyValuePair(Of String, String)(LAST_NAME_LBL, Participant.LastName))
                End If
            Next

            For Each Poll In TargetPollingSession.Polls
                Dim SlideObject = GetSpecifiedSlide(TargetPollingSession, Poll.SlideOrdinal)
                ' The null-conditional access means a poll whose slide or voting rule is missing
                ' is simply skipped and gets no rule in the export.
                Dim VR = SlideObject?.VotingRule
                If VR IsNot Nothing Then
                    MyExportManager.SetVotingRule(Poll.PollOrdinal, VR.Rule, VR.DefinedPassPercentage, VR.IsCustomSubRulePercent, VR.IgnoreNonVoters)
                End If
            Next

            ' Copies the report display choices (percentages, weighting, full answer text,
            ' summary) from the view model into the export manager once per setup.
            With _MainWindowViewModelObj.VotingReportSettings
                MyExportManager.SetVotingReportSettings(.ShowPercentageResult, .ShowWeightedResult, .ShowFullAnswerText, .ShowSummary)
            End With
            result = True

            Return result
        Catch ex As Exception
            result = False
            HandleException("MainWindow.SetupExportManagerData_Voting", ex)
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Reads the session's participants, keeps one per ParticipantKey and sorts them by key. It
    ''' then fills the name fields from descriptors where descriptors exist. The local list here is
    ''' separate from the field of the same name; callers assign the result themselves.
    ''' </summary>
    Private Function GetParticipants(SessionKey As String) As List(Of PollModels.Participant)

        Dim AllParticipant As BindingList(Of PollModels.Participant) = MyLocalPollService.GetPollingSessionParticipants(CommonComponents.MyLocalCredential, SessionKey)

        ' For duplicate keys the first occurrence is kept, and the result is sorted ascending by
        ' key. For example, keys B, A, B become A, B, where B is the first B seen.
        Dim UniqueParticipants As List(Of PollModels.Participant) = AllParticipant.GroupBy(Function(p) p.ParticipantKey).Select(Function(group) group.First()).OrderBy(Function(p) p.ParticipantKey).ToList()

        For Each UniqueParticipant In UniqueParticipants
            ' The names are overwritten from the "First Name" and "Last Name" descriptors, and set
            ' to an empty string when a key is absent. Participants without descriptors keep the
            ' names they already had. This changes the participant objects returned by the
            ' service.
            If UniqueParticipant.Descriptors?.Count > 0 Then
                UniqueParticipant.FirstName = If(UniqueParticipant.Descriptors.ContainsKey(FIRST_NAME_LBL), UniqueParticipant.Descriptors(FIRST_NAME_LBL), String.Empty)
                UniqueParticipant.LastName = If(UniqueParticipant.Descriptors.ContainsKey(LAST_NAME_LBL), UniqueParticipant.Descriptors(LAST_NAME_LBL), String.Empty)
            End If
        Next

        Return UniqueParticipants
    End Function

    ''' <summary>
    ''' Works like Voting, except that every participant gets first and last name under the fixed
    ''' labels, whatever the key length or descriptors. Returns False if AllData fails or an
    ''' exception occurs.
    ''' </summary>
    Private Function SetupExportManagerData_Custom(ByVal TargetPollingSession As Session) As Boolean
        Dim result As Boolean = False
        Try
            result = SetupExportManagerData_AllData(TargetPollingSession)
            If Not result Then Return result
            Dim currentOrdinal As Integer = 0

            For Each Participant In UniqueParticipants
                currentOrdinal += 1
                MyExportManager.SetParticipantDescriptorValue(currentOrdinal, New KeyValuePair(Of String, String)(FIRST_NAME_LBL, Participant.FirstName))
                MyExportManager.SetParticipantDescriptorValue(currentOrdinal, New KeyValuePair(Of String, String)(LAST_NAME_LBL, Participant.LastName))
            Next

            For Each Poll In TargetPollingSession.Polls
                Dim SlideObject = GetSpecifiedSlide(TargetPollingSession, Poll.SlideOrdinal)
                Dim VR = SlideObject?.VotingRule
                If VR IsNot Nothing Then
                    MyExportManager.SetVotingRule(Poll.PollOrdinal, VR.Rule, VR.DefinedPassPercentage, VR.IsCustomSubRulePercent, VR.IgnoreNonVoters)
                End If
            Next

            With _MainWindowViewModelObj.VotingReportSettings
                MyExportManager.SetVotingReportSettings(.ShowPercentageResult, .ShowWeightedResult, .ShowFullAnswerText, .ShowSummary)
            End With
            result = True

            Return result
        Catch ex As Exception
            result = False
            HandleException("MainWindow.SetupExportManagerData_Custom", ex)
            Return result
        End Try
    End Function


#End Region

End Class
