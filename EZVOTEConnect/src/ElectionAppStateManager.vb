' Stores one subscription's election session on disk through the poll service: questions,
' participants, each question's state, category colours, sidebar and grid settings, the polling
' session and polling responses. Every entry lives in a per-subscription folder under a fixed
' ".json" key. Readers return a default, an empty list or Nothing when an entry is missing, and
' all public members send errors to HandleException instead of throwing. Question state is kept
' apart from the question list: each state is written to its own ordinal-named file, detached
' while the list is written, and read back on demand by LoadQuestionState. Category colours are
' WPF brushes held in a static on GridParticipant, turned into strings on the UI thread before any
' save lock is taken.
Imports PollServiceLibrary.PollService
Imports System.Runtime.CompilerServices
Imports PollModels
Imports ElectionAppControlLibrary
Imports System.IO
Imports System.Linq
Imports System.Windows.Media
Imports Newtonsoft.Json


Public Class ElectionAppStateManager
    Private Const QUESTIONS_KEY As String = "ElectionQuestions.json"
    Private Const PARTICIPANTS_KEY As String = "ElectionParticipants.json"
    Private Const VOTINGGRIDSETTINGS_KEY As String = "VotingGridSettings.json"
    Private Const ANSWEROPTIONSETTINGS_KEY As String = "AnswerOptionsSettings.json"
    Private Const RESTORESESSIONSETTINGS_KEY As String = "RestoreSessionSettings.json"
    Private Const TOPICTYPEGRIDSETTINGS_KEY As String = "TopicTypeGridSettings.json"
    Private Const MAINSIDEBARSETTINGS_KEY As String = "MainSidebarSettings.json"
    Private Const POLLINGSESSIONSTATE_KEY As String = "PollingSessionState.json"
    Private Const Category_key As String = "CategoriesData.json"
    Private Const POLLINGRESPONSES_KEY As String = "PollingResponses.json"
    Private Const SESSIONNAME_KEY As String = "SessionName.json"
    ''' <summary>
    ''' Per-question state files are named this prefix plus the poll slide ordinal plus ".json".
    ''' DiscardQuestionStateFiles deletes every file matching this prefix, so no other key may start
    ''' with it.
    ''' </summary>
    Private Const QUESTIONSTATE_PREFIX As String = "ElectionQuestionState_"

    Private Const SUBSCRIPTIONPREFIX As String = "Sub"
    ''' <summary>
    ''' The trailing separator lets keys be appended straight onto _Location to form file paths, as
    ''' GetSavedCategoryColors does.
    ''' </summary>
    Private Const _PathDelimiter As String = "\"

    ''' <summary>
    ''' Used only by ExportOldSettingsToNewDataStore.
    ''' </summary>
    Private _LockboxManager As LockboxManager.LockboxManager
    Private _MyLocalPollService As PollServiceLibrary.PollService
    Private _Loger As LoggingLibrary.Logging
    Private _Location As String
    ''' <summary>
    ''' The locks are Shared, so every instance in the process serializes through them, even
    ''' instances for different subscriptions. Where two are nested, the session lock is taken
    ''' before the participants-category lock; taking them in the reverse order elsewhere could
    ''' deadlock.
    ''' </summary>
    Private Shared ReadOnly _ParticipantsCategorySaveLock As New Object()
    Private Shared ReadOnly _SessionStateSaveLock As New Object()
    Private Shared ReadOnly _PollingResponsesSaveLock As New Object()

    ''' <summary>
    ''' The folder is the ElectionData path, then "Sub", then the subscription id, then a separator;
    ''' for example, id "42" gives that path followed by "Sub42\". No separator is inserted after
    ''' the located path. A failure while creating the folder is not caught here and reaches the
    ''' caller.
    ''' </summary>
    Public Sub New(myLocalPollService As PollServiceLibrary.PollService, lockboxManager As LockboxManager.LockboxManager, loger As LoggingLibrary.Logging, subscriptionId As String)

        _MyLocalPollService = myLocalPollService
        _LockboxManager = lockboxManager
        _Loger = loger
        _Location = CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.ElectionData) & SUBSCRIPTIONPREFIX & subscriptionId + _PathDelimiter
        If Not My.Computer.FileSystem.DirectoryExists(_Location) Then
            My.Computer.FileSystem.CreateDirectory(_Location)
        End If
    End Sub
    ''' <summary>
    ''' Each settings argument that is Nothing is skipped, which leaves its stored entry unchanged.
    ''' These writes take no lock and do not retry. An exception stops the writes after it, and it
    ''' is logged under this method's name.
    ''' </summary>
    Public Sub SaveState(mainSidebarSettings As MainSidebarSettings, votingGridSettings As VotingGridSideBarSettings, restoreSettings As RestoreSessionSettings, topicTypeGridSettings As TopicTypeGridSettings, answerOptionsSettings As AnswerOptionSettings)
        Try
            ' This runs first, so saved category colours are loaded into GridParticipant before
            ' any settings are written. If no colours are stored yet, the current ones are saved
            ' instead.
            SetParticipantsCategory()

            If Not mainSidebarSettings Is Nothing Then
                _MyLocalPollService.SaveDataToLocation(mainSidebarSettings, _Location, MAINSIDEBARSETTINGS_KEY)
            End If

            If Not votingGridSettings Is Nothing Then
                _MyLocalPollService.SaveDataToLocation(votingGridSettings, _Location, VOTINGGRIDSETTINGS_KEY)
            End If

            If Not restoreSettings Is Nothing Then
                _MyLocalPollService.SaveDataToLocation(restoreSettings, _Location, RESTORESESSIONSETTINGS_KEY)
            End If

            If Not topicTypeGridSettings Is Nothing Then
                _MyLocalPollService.SaveDataToLocation(topicTypeGridSettings, _Location, TOPICTYPEGRIDSETTINGS_KEY)
            End If

            If Not answerOptionsSettings Is Nothing Then
                _MyLocalPollService.SaveDataToLocation(answerOptionsSettings, _Location, ANSWEROPTIONSETTINGS_KEY)
            End If
        Catch ex As Exception
            HandleException(ex)

        End Try
    End Sub
    ''' <summary>
    ''' If reading the colours fails, ReadCategoryColors returns Nothing and nothing is written.
    ''' </summary>
    Public Sub SaveParticipantsCategory()
        ' Colours are read before the lock is taken, since reading them may wait on the UI thread.
        SaveCategoryColors(ReadCategoryColors())
    End Sub

    ''' <summary>
    ''' Returns Nothing only when reading fails. Callers treat Nothing as "skip the colour write",
    ''' while an empty dictionary is still written.
    ''' </summary>
    Private Function ReadCategoryColors() As Dictionary(Of String, String)
        Try
            Return GetSerializableCategoryColors()
        Catch ex As Exception
            HandleException(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' The write goes through the retry helper, so up to three IOExceptions are tolerated before
    ''' the failure is logged.
    ''' </summary>
    Private Sub SaveCategoryColors(categoryColors As Dictionary(Of String, String))
        If categoryColors Is Nothing Then
            Return
        End If

        Try
            SyncLock _ParticipantsCategorySaveLock
                SaveDataToLocationWithRetry(Of Dictionary(Of String, String))(categoryColors, Category_key)
            End SyncLock
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' When colours are stored and load successfully, the stored colours replace the in-memory
    ''' ones. When they are absent, or GetSavedCategoryColors returns Nothing because the file is
    ''' blank, unparsable or unreadable, the current in-memory colours are written over the entry.
    ''' </summary>
    Public Sub SetParticipantsCategory()

        Try
            If Not _MyLocalPollService.IsDataAvailable(_Location, Category_key) Then
                SaveParticipantsCategory()
            Else
                Try
                    'Get Category Colors
                    Dim colors = GetSavedCategoryColors()

                    If Not colors Is Nothing Then

                        ' This replaces the whole shared dictionary. Categories whose stored
                        ' colour was blank or could not be parsed disappear from it, and a stored
                        ' "{}" leaves it empty.
                        GridParticipant.Category_Color = colors
                    Else
                        SaveParticipantsCategory()
                    End If

                Catch ex As FileNotFoundException
                    SaveParticipantsCategory()

                Catch ex As DirectoryNotFoundException
                    SaveParticipantsCategory()
                End Try

            End If

        Catch ex As Exception
            HandleException(ex)

        End Try
    End Sub
    ''' <summary>
    ''' Starts from a new default instance and replaces it only when the entry exists. A failed read
    ''' is logged and the default is returned. If the poll service yields Nothing, that Nothing is
    ''' returned.
    ''' </summary>
    Public Function GetTopicTypeGridSettings() As TopicTypeGridSettings
        Dim output As New TopicTypeGridSettings

        Try
            If _MyLocalPollService.IsDataAvailable(_Location, TOPICTYPEGRIDSETTINGS_KEY) Then
                output = _MyLocalPollService.GetDataFromLocation(Of TopicTypeGridSettings)(_Location, TOPICTYPEGRIDSETTINGS_KEY)
            End If

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return output
    End Function

    Public Function GetSessionName() As String
        ' Returned when no name is stored or the read fails.
        Dim output As String = "Voting & Election"

        Try
            If _MyLocalPollService.IsDataAvailable(_Location, SESSIONNAME_KEY) Then
                output = _MyLocalPollService.GetDataFromLocation(Of String)(_Location, SESSIONNAME_KEY)
            End If

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return output
    End Function

    ''' <summary>
    ''' Same pattern: a default instance unless a stored entry is read successfully.
    ''' </summary>
    Public Function GetMainSidebarSettings() As MainSidebarSettings
        Dim output As New MainSidebarSettings

        Try
            If _MyLocalPollService.IsDataAvailable(_Location, MAINSIDEBARSETTINGS_KEY) Then
                output = _MyLocalPollService.GetDataFromLocation(Of MainSidebarSettings)(_Location, MAINSIDEBARSETTINGS_KEY)
            End If

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return output
    End Function

    ''' <summary>
    ''' Same pattern: a default instance unless a stored entry is read successfully.
    ''' </summary>
    Public Function GetRestoreSessionSettings() As RestoreSessionSettings
        Dim output As New RestoreSessionSettings

        Try
            If _MyLocalPollService.IsDataAvailable(_Location, RESTORESESSIONSETTINGS_KEY) Then
                output = _MyLocalPollService.GetDataFromLocation(Of RestoreSessionSettings)(_Location, RESTORESESSIONSETTINGS_KEY)
            End If

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return output
    End Function

    ''' <summary>
    ''' Same pattern: a default instance unless a stored entry is read successfully.
    ''' </summary>
    Public Function GetAnswerOptionSettings() As AnswerOptionSettings
        Dim output As New AnswerOptionSettings

        Try
            If _MyLocalPollService.IsDataAvailable(_Location, ANSWEROPTIONSETTINGS_KEY) Then
                output = _MyLocalPollService.GetDataFromLocation(Of AnswerOptionSettings)(_Location, ANSWEROPTIONSETTINGS_KEY)
            End If

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return output
    End Function

    ''' <summary>
    ''' Same pattern: a default instance unless a stored entry is read successfully.
    ''' </summary>
    Public Function GetVotingGridSettings() As VotingGridSideBarSettings
        Dim output As New VotingGridSideBarSettings

        Try
            If _MyLocalPollService.IsDataAvailable(_Location, VOTINGGRIDSETTINGS_KEY) Then
                output = _MyLocalPollService.GetDataFromLocation(Of VotingGridSideBarSettings)(_Location, VOTINGGRIDSETTINGS_KEY)
            End If

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return output
    End Function

    ''' <summary>
    ''' Nothing lists count as empty. When both lists are empty, all session data is discarded
    ''' instead of writing empty files. Otherwise each part is written, and an empty part removes
    ''' its own entry; for example, 3 questions and 0 participants writes the questions and removes
    ''' the participants entry. Both callees log their own errors, so a failed question save does
    ''' not stop the participant save.
    ''' </summary>
    Public Sub SaveSessionState(questions As List(Of ElectionQuestion), participants As List(Of GridParticipant))
        Try
            ' Colours are read before the lock is taken, since reading them may wait on the UI
            ' thread.
            Dim categoryColors As Dictionary(Of String, String) = ReadCategoryColors()

            ' Holding the session lock across both saves keeps another session save from
            ' interleaving between them. The callees take the same lock again, which Monitor
            ' allows on the same thread.
            SyncLock _SessionStateSaveLock
                Dim currentQuestions As List(Of ElectionQuestion) = If(questions, New List(Of ElectionQuestion)())
                Dim currentParticipants As List(Of GridParticipant) = If(participants, New List(Of GridParticipant)())

                If currentQuestions.Count > 0 OrElse currentParticipants.Count > 0 Then

                    SaveQuestionsState(currentQuestions)

                    SaveParticipantsState(currentParticipants, categoryColors)

                Else
                    DiscardSessionState()
                End If
            End SyncLock

        Catch ex As Exception
            HandleException(ex)

        End Try
    End Sub

    Public Sub SaveParticipantsState(participants As List(Of GridParticipant))
        SaveParticipantsState(participants, ReadCategoryColors())
    End Sub

    ''' <summary>
    ''' Colours are written before the participant list, with the session lock held around the
    ''' participants-category lock. An empty list removes the participants entry rather than writing
    ''' an empty one.
    ''' </summary>
    Private Sub SaveParticipantsState(participants As List(Of GridParticipant), categoryColors As Dictionary(Of String, String))
        Try
            SyncLock _SessionStateSaveLock
                SaveCategoryColors(categoryColors)

                Dim currentParticipants As List(Of GridParticipant) = If(participants, New List(Of GridParticipant)())

                If currentParticipants.Count > 0 Then
                    SaveDataToLocationWithRetry(Of List(Of GridParticipant))(currentParticipants, PARTICIPANTS_KEY)
                Else
                    _MyLocalPollService.RemoveData(_Location, PARTICIPANTS_KEY)
                End If
            End SyncLock

        Catch ex As Exception
            HandleException(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Logs failures and swallows them. ExportOldSettingsToNewDataStore calls the throwing variant
    ''' instead, so that a failure there keeps the lockbox entry.
    ''' </summary>
    Public Sub SaveQuestionsState(questions As List(Of ElectionQuestion))
        Try
            SaveQuestionsStateOrThrow(questions)

        Catch ex As Exception
            HandleException(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Each question that has a state first has that state written to its own file. The state is
    ''' then detached and the question flagged as unloaded, so the list is written without the
    ''' embedded state. The Finally block puts back every detached state and flag even when the list
    ''' write throws, so the in-memory questions end up as they began. A question whose state file
    ''' fails to save keeps its state, and that state is then written inside the list.
    ''' </summary>
    Private Sub SaveQuestionsStateOrThrow(questions As List(Of ElectionQuestion))
        SyncLock _SessionStateSaveLock
            Dim currentQuestions As List(Of ElectionQuestion) = If(questions, New List(Of ElectionQuestion)())

            If currentQuestions.Count > 0 Then
                ' Keyed by question object. If the same object appears twice in the list, the
                ' second pass sees QuestionState already Nothing and skips it, so the original
                ' values are stashed only once.
                Dim stashedOverlayPollStates As New Dictionary(Of ElectionQuestion, QuestionState)()
                Dim stashedUnloadFlags As New Dictionary(Of ElectionQuestion, Boolean)()

                Try
                    For Each electionQuestion In currentQuestions
                        ' SaveQuestionState is called inside the condition, so a state is detached
                        ' only after its file was written. Short-circuiting skips the call for
                        ' Nothing entries.
                        If electionQuestion Is Nothing OrElse electionQuestion.QuestionState Is Nothing OrElse Not SaveQuestionState(electionQuestion) Then
                            Continue For
                        End If

                        stashedOverlayPollStates(electionQuestion) = electionQuestion.QuestionState
                        stashedUnloadFlags(electionQuestion) = electionQuestion.IsQuestionStateUnloaded
                        electionQuestion.QuestionState = Nothing
                        electionQuestion.IsQuestionStateUnloaded = True
                    Next

                    SaveDataToLocationWithRetry(Of List(Of ElectionQuestion))(currentQuestions, QUESTIONS_KEY)
                Finally
                    For Each stashedKvp In stashedOverlayPollStates
                        stashedKvp.Key.QuestionState = stashedKvp.Value
                        stashedKvp.Key.IsQuestionStateUnloaded = stashedUnloadFlags(stashedKvp.Key)
                    Next
                End Try
            Else
                ' An empty question list removes both the list entry and every per-question state
                ' file.
                _MyLocalPollService.RemoveData(_Location, QUESTIONS_KEY)
                DiscardQuestionStateFiles()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' For example, ordinal 5 gives "ElectionQuestionState_5.json".
    ''' </summary>
    Private Function GetQuestionStateFileName(pollSlideOrdinal As Integer) As String
        Return $"{QUESTIONSTATE_PREFIX}{pollSlideOrdinal}.json"
    End Function

    ''' <summary>
    ''' Returns False when there is nothing to save or when the write fails, with the failure
    ''' logged. The file name comes from the state's PollSlideOrdinal, so two states with the same
    ''' ordinal overwrite one file. ApplyQuestionStateMetadata is given the key only after the write
    ''' succeeds.
    ''' </summary>
    Public Function SaveQuestionState(question As ElectionQuestion) As Boolean
        Try
            SyncLock _SessionStateSaveLock
                If question Is Nothing OrElse question.QuestionState Is Nothing Then
                    Return False
                End If

                Dim dataKey As String = GetQuestionStateFileName(question.QuestionState.PollSlideOrdinal)
                SaveDataToLocationWithRetry(Of QuestionState)(question.QuestionState, dataKey)
                question.ApplyQuestionStateMetadata(question.QuestionState, dataKey)
                Return True
            End SyncLock

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return False
    End Function

    ''' <summary>
    ''' A state already in memory wins. Otherwise the key is QuestionStateStorageKey, or, when that
    ''' is empty and the ordinal is at least 0, the ordinal-based file name; a negative ordinal with
    ''' no key means no state. A loaded state is attached to the question. A missing entry or a read
    ''' error returns Nothing. No lock is taken on this read.
    ''' </summary>
    Public Function LoadQuestionState(question As ElectionQuestion) As QuestionState
        Try
            If question Is Nothing Then
                Return Nothing
            End If

            If question.QuestionState IsNot Nothing Then
                Return question.QuestionState
            End If

            Dim dataKey As String = question.QuestionStateStorageKey

            If String.IsNullOrEmpty(dataKey) AndAlso question.QuestionStatePollSlideOrdinal >= 0 Then
                dataKey = GetQuestionStateFileName(question.QuestionStatePollSlideOrdinal)
            End If

            If String.IsNullOrEmpty(dataKey) OrElse Not _MyLocalPollService.IsDataAvailable(_Location, dataKey) Then
                Return Nothing
            End If

            Dim loadedState As QuestionState = _MyLocalPollService.GetDataFromLocation(Of QuestionState)(_Location, dataKey)

            If loadedState IsNot Nothing Then
                question.QuestionState = loadedState
                question.ApplyQuestionStateMetadata(loadedState, dataKey)
            End If

            Return loadedState

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Saves and releases in-memory state only for questions that have polled and are not polling
    ''' or in progress. Reviewing questions are skipped unless includeReviewing is set, and so are
    ''' questions whose ordinal is in keepOrdinals. For example, from 4 polled questions, one in
    ''' progress and one kept, at most 2 are unloaded. The return value is the number actually
    ''' released, which stays correct when an exception stops the loop partway.
    ''' </summary>
    Public Function UnloadQuestionStates(questions As IEnumerable(Of ElectionQuestion), Optional keepOrdinals As HashSet(Of Integer) = Nothing, Optional includeReviewing As Boolean = False) As Integer
        Dim unloadedCount As Integer = 0

        Try
            If questions Is Nothing Then
                Return unloadedCount
            End If

            For Each electionQuestion In questions
                If electionQuestion Is Nothing OrElse electionQuestion.QuestionState Is Nothing Then
                    Continue For
                End If

                If Not electionQuestion.HasPolled OrElse electionQuestion.PollingInProgress OrElse electionQuestion.Status = ElectionAppEnums.VotingStatus.InProgress Then
                    Continue For
                End If

                If electionQuestion.IsReviewing AndAlso Not includeReviewing Then
                    Continue For
                End If

                Dim ordinal As Integer = electionQuestion.GetQuestionStateOrdinal()

                If keepOrdinals IsNot Nothing AndAlso keepOrdinals.Contains(ordinal) Then
                    Continue For
                End If

                ' The reference is cleared only after the file write succeeded, so no state is
                ' dropped without a saved copy.
                If SaveQuestionState(electionQuestion) Then
                    electionQuestion.ClearQuestionStateReference()
                    unloadedCount += 1
                End If
            Next

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return unloadedCount
    End Function

    ''' <summary>
    ''' Takes no lock and does not retry, unlike the session-state writers.
    ''' </summary>
    Public Sub SaveSessionNameState(sessionName As String)
        Try
            _MyLocalPollService.SaveDataToLocation(sessionName, _Location, SESSIONNAME_KEY)

        Catch ex As Exception
            HandleException(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Polling session state, responses, settings and colours are kept. SaveSessionState calls this
    ''' while holding the session lock; this method takes no lock itself.
    ''' </summary>
    Public Sub DiscardSessionState()
        Try
            _MyLocalPollService.RemoveData(_Location, QUESTIONS_KEY)
            _MyLocalPollService.RemoveData(_Location, PARTICIPANTS_KEY)

            DiscardQuestionStateFiles()

        Catch ex As Exception
            HandleException(ex)

        End Try
    End Sub

    Public Function DoesSessionStateExist() As Boolean

        Try
            ' The non-short-circuit Or checks both entries. The result is True when either exists
            ' and False after a logged error.
            Return _MyLocalPollService.IsDataAvailable(_Location, QUESTIONS_KEY) Or _MyLocalPollService.IsDataAvailable(_Location, PARTICIPANTS_KEY)

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return False
    End Function

    ''' <summary>
    ''' Unlike the settings getters, this returns Nothing when nothing is stored or the read fails,
    ''' so callers must check for it.
    ''' </summary>
    Public Function GetPollingSessionState() As PollingSessionState
        Dim output As PollingSessionState = Nothing

        Try
            If _MyLocalPollService.IsDataAvailable(_Location, POLLINGSESSIONSTATE_KEY) Then
                output = _MyLocalPollService.GetDataFromLocation(Of PollingSessionState)(_Location, POLLINGSESSIONSTATE_KEY)
            End If

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return output
    End Function

    ''' <summary>
    ''' A Nothing session is passed through to the poll service unchanged.
    ''' </summary>
    Public Sub SavePollingSessionState(session As PollingSessionState)
        Try
            SyncLock _SessionStateSaveLock
                SaveDataToLocationWithRetry(Of PollingSessionState)(session, POLLINGSESSIONSTATE_KEY)
            End SyncLock

        Catch ex As Exception
            HandleException(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Takes no lock, so it can run while a save holding the session lock is in progress.
    ''' </summary>
    Public Sub DiscardPollingSessionStateData()
        Try
            _MyLocalPollService.RemoveData(_Location, POLLINGSESSIONSTATE_KEY)

        Catch ex As Exception
            HandleException(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty list, when nothing is stored or the read fails.
    ''' </summary>
    Public Function GetPollingResponses() As List(Of Response)
        Dim output As List(Of Response) = Nothing

        Try
            If _MyLocalPollService.IsDataAvailable(_Location, POLLINGRESPONSES_KEY) Then
                output = _MyLocalPollService.GetDataFromLocation(Of List(Of Response))(_Location, POLLINGRESPONSES_KEY)
            End If

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return output
    End Function

    ''' <summary>
    ''' Uses a lock separate from session state, so response saves never wait on question or
    ''' participant saves.
    ''' </summary>
    Public Sub SavePollingResponses(responses As List(Of Response))
        Try
            SyncLock _PollingResponsesSaveLock
                SaveDataToLocationWithRetry(Of List(Of Response))(responses, POLLINGRESPONSES_KEY)
            End SyncLock

        Catch ex As Exception
            HandleException(ex)

        End Try
    End Sub

    Public Sub DiscardPollingResponses()
        Try
            SyncLock _PollingResponsesSaveLock
                _MyLocalPollService.RemoveData(_Location, POLLINGRESPONSES_KEY)
            End SyncLock

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Questions still carrying embedded state, which happens when their state file failed to save,
    ''' have that state written out and released. Questions without state but with a storage key or
    ''' an ordinal of at least 0 are flagged as unloaded, so LoadQuestionState can fetch them later.
    ''' The list file itself is not rewritten here. An empty list is returned when the entry is
    ''' missing, reads as Nothing, or fails to load.
    ''' </summary>
    Public Function GetQuestionList() As List(Of ElectionQuestion)

        Try
            If _MyLocalPollService.IsDataAvailable(_Location, QUESTIONS_KEY) Then

                Dim questionList As List(Of ElectionQuestion) = _MyLocalPollService.GetDataFromLocation(Of List(Of ElectionQuestion))(_Location, QUESTIONS_KEY)

                If questionList IsNot Nothing Then
                    For Each electionQuestion In questionList
                        If electionQuestion Is Nothing Then
                            Continue For
                        End If

                        If electionQuestion.QuestionState IsNot Nothing Then
                            If SaveQuestionState(electionQuestion) Then
                                electionQuestion.ClearQuestionStateReference()
                            End If
                        ElseIf Not String.IsNullOrEmpty(electionQuestion.QuestionStateStorageKey) OrElse electionQuestion.QuestionStatePollSlideOrdinal >= 0 Then
                            electionQuestion.IsQuestionStateUnloaded = True
                        End If
                    Next

                    Return questionList
                End If
            End If

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return New List(Of ElectionQuestion)

    End Function

    ''' <summary>
    ''' Deletes only top-level files matching the state prefix. Each deletion has its own Try, so
    ''' one locked file does not stop the rest from being removed.
    ''' </summary>
    Private Sub DiscardQuestionStateFiles()
        Try
            If Not My.Computer.FileSystem.DirectoryExists(_Location) Then
                Return
            End If

            Dim questionStateFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(_Location, FileIO.SearchOption.SearchTopLevelOnly, $"{QUESTIONSTATE_PREFIX}*.json")

            For Each questionStateFile In questionStateFiles
                Try
                    My.Computer.FileSystem.DeleteFile(questionStateFile)

                Catch ex As Exception
                    HandleException(ex)

                End Try
            Next

        Catch ex As Exception
            HandleException(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Returns the poll service's result unchanged, which may be Nothing. An empty list is returned
    ''' only when the entry is absent or the read throws.
    ''' </summary>
    Public Function GetParticipantList() As List(Of GridParticipant)

        Try
            If _MyLocalPollService.IsDataAvailable(_Location, PARTICIPANTS_KEY) Then
                Return _MyLocalPollService.GetDataFromLocation(Of List(Of GridParticipant))(_Location, PARTICIPANTS_KEY)
            End If

        Catch ex As Exception
            HandleException(ex)

        End Try

        Return New List(Of GridParticipant)

    End Function
    ''' <summary>
    ''' CallerMemberName fills in the calling method's name, so a failure in SaveState is logged as
    ''' "ElectionAppStateManager-SaveState". Errors from the logger are swallowed, so this never
    ''' throws.
    ''' </summary>
    Public Sub HandleException(ByVal targetException As Exception, <CallerMemberName()> Optional ByVal CallerMessage As String = "")
        Try
            _Loger.LogException("ElectionAppStateManager-" & CallerMessage, targetException)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A brush created on the UI thread can throw when read from another thread unless it is
    ''' frozen, so off-thread callers marshal the read through Dispatcher.Invoke. Invoke blocks
    ''' until the UI thread runs the read, which is why callers do this before taking a save lock.
    ''' With no running Application, or when already on the UI thread, the colours are built
    ''' directly.
    ''' </summary>
    Private Function GetSerializableCategoryColors() As Dictionary(Of String, String)
        Dim uiDispatcher = System.Windows.Application.Current?.Dispatcher

        If uiDispatcher IsNot Nothing AndAlso Not uiDispatcher.CheckAccess() Then
            Dim serializableColors As Dictionary(Of String, String) = Nothing

            uiDispatcher.Invoke(Sub()
                                    serializableColors = BuildSerializableCategoryColors()
                                End Sub)

            Return serializableColors
        End If

        Return BuildSerializableCategoryColors()
    End Function

    ''' <summary>
    ''' The dictionary is snapshotted with ToList before iteration. Entries with a Nothing brush are
    ''' skipped. Color.ToString gives the "#AARRGGBB" form, for example "#FFFF0000" for opaque red.
    ''' </summary>
    Private Function BuildSerializableCategoryColors() As Dictionary(Of String, String)
        Dim serializableColors As New Dictionary(Of String, String)

        If GridParticipant.Category_Color Is Nothing Then
            Return serializableColors
        End If

        For Each categoryColor In GridParticipant.Category_Color.ToList()
            If categoryColor.Value Is Nothing Then
                Continue For
            End If

            serializableColors(categoryColor.Key) = categoryColor.Value.Color.ToString()
        Next

        Return serializableColors
    End Function

    ''' <summary>
    ''' Reads the file directly at _Location plus the key rather than through the poll service. It
    ''' returns Nothing for a missing, blank or unparsable file and for any error, which makes
    ''' SetParticipantsCategory rewrite the file. Blank or unparsable colour strings are skipped one
    ''' by one.
    ''' </summary>
    Private Function GetSavedCategoryColors() As Dictionary(Of String, SolidColorBrush)
        Try
            Dim colorFilePath As String = _Location & Category_key

            If Not File.Exists(colorFilePath) Then
                Return Nothing
            End If

            Dim json As String = File.ReadAllText(colorFilePath)

            If String.IsNullOrWhiteSpace(json) Then
                Return Nothing
            End If

            Dim savedColors = GetSavedCategoryColorValues(json)

            If savedColors Is Nothing Then
                Return Nothing
            End If

            Dim rebuiltColors As New Dictionary(Of String, SolidColorBrush)()

            For Each categoryColor In savedColors
                If String.IsNullOrWhiteSpace(categoryColor.Value) Then
                    Continue For
                End If

                Try
                    ' ColorConverter accepts hex strings such as "#FFFF0000" and named colours
                    ' such as "Red".
                    rebuiltColors(categoryColor.Key) = New SolidColorBrush(CType(ColorConverter.ConvertFromString(categoryColor.Value), Color))
                Catch ex As Exception
                    'Skip invalid colors.
                End Try
            Next

            Return rebuiltColors

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A flat category-to-string map is tried first. If that parse fails, the parser for objects
    ''' carrying a Color property is tried.
    ''' </summary>
    Private Function GetSavedCategoryColorValues(json As String) As Dictionary(Of String, String)
        Dim savedColors = TryDeserializeCategoryColorStrings(json)

        If savedColors IsNot Nothing Then
            Return savedColors
        End If

        Return TryDeserializeLegacyCategoryColorStrings(json)
    End Function

    ''' <summary>
    ''' Any parse error yields Nothing, and the caller then falls through to the object-valued
    ''' parser. If that parser also returns Nothing, GetSavedCategoryColors returns Nothing.
    ''' </summary>
    Private Function TryDeserializeCategoryColorStrings(json As String) As Dictionary(Of String, String)
        Try
            Return JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(json)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Accepts a map of categories to objects. For example, {"Board":{"Color":"#FF00FF00"}} gives
    ''' "Board" mapped to "#FF00FF00". Categories whose object has neither key are dropped, and a
    ''' Nothing colour value is kept as Nothing, to be skipped later as blank.
    ''' </summary>
    Private Function TryDeserializeLegacyCategoryColorStrings(json As String) As Dictionary(Of String, String)
        Try
            Dim rawCategoryColors = JsonConvert.DeserializeObject(Of Dictionary(Of String, Dictionary(Of String, Object)))(json)

            If rawCategoryColors Is Nothing Then
                Return Nothing
            End If

            Dim savedColors As New Dictionary(Of String, String)()

            For Each rawCategoryColor In rawCategoryColors
                If rawCategoryColor.Value Is Nothing Then
                    Continue For
                End If

                Dim colorValue As Object = Nothing

                ' The dictionary lookup is case-sensitive, so both spellings are checked, and
                ' "Color" wins when both are present.
                If rawCategoryColor.Value.TryGetValue("Color", colorValue) OrElse rawCategoryColor.Value.TryGetValue("color", colorValue) Then
                    savedColors(rawCategoryColor.Key) = If(colorValue Is Nothing, Nothing, colorValue.ToString())
                End If
            Next

            Return savedColors
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Tries up to three writes and sleeps 50 ms after each IOException, including the last one,
    ''' before rethrowing the last IOException. Any other exception type propagates at once without
    ''' a retry. For example, two IOExceptions followed by a success return after about 100 ms of
    ''' sleep.
    ''' </summary>
    Private Sub SaveDataToLocationWithRetry(Of T)(data As T, fileName As String)
        Dim lastException As Exception = Nothing

        For attemptCount = 1 To 3
            Try
                _MyLocalPollService.SaveDataToLocation(Of T)(data, _Location, fileName)
                Return
            Catch ex As IO.IOException
                lastException = ex
                Threading.Thread.Sleep(50)
            End Try
        Next

        Throw lastException
    End Sub

    ''' <summary>
    ''' Moves lockbox strings into the data store, blanking each lockbox entry only after its own
    ''' file write succeeded. An exception jumps to the logger and leaves the remaining lockbox
    ''' entries for the next run. Restore and voting-grid settings are moved whenever present, while
    ''' questions and participants are moved only when the "ElectionAppState" entry is non-empty.
    ''' </summary>
    Public Sub ExportOldSettingsToNewDataStore()
        Try
            Dim data As String = _LockboxManager.GetString("RestoreSessionSettings")

            If Not String.IsNullOrEmpty(data) Then

                Dim restoreSessionSettings As RestoreSessionSettings = JsonConvert.DeserializeObject(Of RestoreSessionSettings)(data)

                _MyLocalPollService.SaveDataToLocation(restoreSessionSettings, _Location, RESTORESESSIONSETTINGS_KEY)

                _LockboxManager.PutString("RestoreSessionSettings", String.Empty)
            End If

            data = _LockboxManager.GetString("VotingGridSettings")

            If Not String.IsNullOrEmpty(data) Then

                Dim votingGridSettings As VotingGridSideBarSettings = JsonConvert.DeserializeObject(Of VotingGridSideBarSettings)(data)

                _MyLocalPollService.SaveDataToLocation(votingGridSettings, _Location, VOTINGGRIDSETTINGS_KEY)

                _LockboxManager.PutString("VotingGridSettings", String.Empty)
            End If

            If Not String.IsNullOrEmpty(_LockboxManager.GetString("ElectionAppState")) Then

                data = _LockboxManager.GetString("ElectionQuestions")

                If Not String.IsNullOrEmpty(data) Then
                    ' JSON that deserializes to Nothing counts as an empty list, so the questions
                    ' entry and all state files are removed.
                    Dim electionQuestions As List(Of ElectionQuestion) = JsonConvert.DeserializeObject(Of List(Of ElectionQuestion))(data)
                    ' The throwing variant is used so that a failed question save skips the
                    ' lockbox blanking below. State is split into per-question files exactly as in
                    ' a normal save.
                    SaveQuestionsStateOrThrow(electionQuestions)

                    _LockboxManager.PutString("ElectionQuestions", String.Empty)
                End If

                data = _LockboxManager.GetString("ElectionParticipants")

                If Not String.IsNullOrEmpty(data) Then
                    Dim electionParticipants As List(Of GridParticipant) = JsonConvert.DeserializeObject(Of List(Of GridParticipant))(data)

                    ' Written without the retry helper and without a lock, unlike
                    ' SaveParticipantsState.
                    _MyLocalPollService.SaveDataToLocation(Of List(Of GridParticipant))(electionParticipants, _Location, PARTICIPANTS_KEY)

                    _LockboxManager.PutString("ElectionParticipants", String.Empty)
                End If

                ' The entry is blanked even when the questions and participants entries were
                ' empty, so this branch runs once.
                _LockboxManager.PutString("ElectionAppState", String.Empty)
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
