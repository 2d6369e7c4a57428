' Collects poll, voting and participant data through update-or-add setters and passes report
' generation to a report object chosen by export type. Initialize, which the constructor calls
' with ResultsByQuestion, clears the reporting lists and gets a fresh ReportClass from
' ReportFactory. The presentation name, poll start, metadata, file type and orientation are
' written straight onto that object. Questions, answers, response slides, filters, texting slides,
' participants, descriptors and voting rules go into lists that are not fields of this class. Most
' child setters throw IndexOutOfRangeException when their parent ordinal is not yet registered, so
' parents must be set first; Export then runs CreateReport on the current report object.
Imports ExportTypeEnumeration = TorvaNex.IExportManager.ExportTypeEnumeration
Imports ExportFileTypeEnumeration = TorvaNex.IExportManager.ExportFileTypeEnumeration
Imports ExportFileOrientationEnumeration = TorvaNex.IExportManager.ExportFileOrientationEnumeration
Imports System.IO

Public Class ExportManager
    Implements IExportManager

    ''' <summary>
    ''' Default export type; the constructor passes it to Initialize, so a new manager produces a
    ''' ResultsByQuestion report until Initialize is called with another type.
    ''' </summary>
    Dim _ExportType As ExportTypeEnumeration = ExportTypeEnumeration.ResultsByQuestion
    ''' <summary>
    ''' These two keep the last orientation and file type set, but Initialize does not push them
    ''' onto the new report object, so after a re-initialize they must be set again.
    ''' </summary>
    Dim _ExportFileOrientation As ExportFileOrientationEnumeration = ExportFileOrientationEnumeration.Vertical
    Dim _ExportFileFormat As ExportFileTypeEnumeration = ExportFileTypeEnumeration.Docx
    ''' <summary>
    ''' Replaced on every Initialize. Every setter that writes through it relies on Initialize
    ''' having run, which the constructor ensures.
    ''' </summary>
    Dim _reportObject As ReportClass

    Public Sub New()
        Me.Initialize(_ExportType)
    End Sub

    ''' <summary>
    ''' Like the poll start and metadata setters below, this writes only to the current report
    ''' object, so a later Initialize discards the value.
    ''' </summary>
    Public Sub SetPresentationName(PresentationName As String) Implements IExportManager.SetPresentationName
        _reportObject.PresentationNameString = PresentationName
    End Sub

    Public Sub SetPollStartedDateTime(pollStartedTime As Date) Implements IExportManager.SetPollStartedDateTime
        _reportObject.PollStarted = pollStartedTime
    End Sub

    Public Sub SetMetaData(metaData As String) Implements IExportManager.SetMetaData
        _reportObject.MetaDataString = metaData
    End Sub

    ''' <summary>
    ''' Order matters here: the lists are cleared before the report object is replaced, so the new
    ''' report starts from empty data. Voting report settings, the keypad label, the tag-descriptor
    ''' flag and ExcelReportLayout are not reset.
    ''' </summary>
    Public Sub Initialize(ExportType As ExportTypeEnumeration) Implements IExportManager.Initialize
        Dim _FilePath As String = String.Empty

        ' Built from the process working directory at the moment of the call, so changing the
        ' current directory later does not move it until Initialize runs again.
        ImagesPathString = Directory.GetCurrentDirectory() & "\Images"

        Me._ResetAllReportingCollection()
        _ExportType = ExportType
        _reportObject = ReportFactory.GetReportObject(_ExportType)
    End Sub

    Public Sub SetExportFileType(ExportFileType As ExportFileTypeEnumeration) Implements IExportManager.SetExportFileType
        _ExportFileFormat = ExportFileType
        ' The format is stored both here and on the report object.
        _reportObject.ExportFileFormat = ExportFileType
    End Sub

    Public Sub SetExportFileOrientation(ExportFileOrientation As ExportFileOrientationEnumeration) Implements IExportManager.SetExportFileOrientation
        _ExportFileOrientation = ExportFileOrientation
        _reportObject.ExportFileOrientation = _ExportFileOrientation

        ' Any orientation other than Vertical maps to HORIZONTAL. ExcelReportLayout lives outside
        ' the report object, so it survives Initialize.
        If ExportFileOrientation.Equals(ExportFileOrientationEnumeration.Vertical) Then
            ExcelReportLayout = "VERTICAL"
        Else
            ExcelReportLayout = "HORIZONTAL"
        End If
    End Sub

    ''' <summary>
    ''' Upserts by ordinal. The optional arguments default to no video, a non-voting, non-anonymous
    ''' question and a result status of "none".
    ''' </summary>
    Public Sub SetQuestion(QuestionOrdinal As Integer, QuestionText As String, Optional ByVal videoLengthInSeconds As UInt32 = 0, Optional ByVal isVotingTopic As Boolean = False, Optional ByVal isAnonymous As Boolean = False, Optional ByVal motion As String = "", Optional ByVal second As String = "", Optional ByVal notes As String = "", Optional ByVal result_status As String = "none", Optional ByVal Count3rdAnswerVote As Boolean = False) Implements IExportManager.SetQuestion
        Dim _Question As New Question
        _Question = lstQuestions.FirstOrDefault(Function(q) q.QuestionOrdinal = QuestionOrdinal)
        ' On an existing ordinal only text, video length, voting-topic and anonymous flags change;
        ' motion, second, notes, result status and Count3rdAnswerVote are applied only when the
        ' question is first created.
        If _Question IsNot Nothing Then
            _Question.QuestionText = QuestionText
            _Question.VideoLengthInSeconds = videoLengthInSeconds
            _Question.IsVotingTopic = isVotingTopic
            _Question.IsAnonymous = isAnonymous
        Else
            lstQuestions.Add(New Question With {.QuestionText = QuestionText,
                                                .QuestionOrdinal = QuestionOrdinal,
                                                .VideoLengthInSeconds = videoLengthInSeconds,
                                                .IsVotingTopic = isVotingTopic,
                                                .IsAnonymous = isAnonymous, .motion = motion, .second = second, .notes = notes, .resultStatus = result_status, .Count3rdAnswerVote = Count3rdAnswerVote})
        End If
    End Sub


    ''' <summary>
    ''' Always appends, with ordinal -1 and no duplicate check, so several pre-voted questions can
    ''' share -1. Ordinal lookups such as SetQuestion(-1, ...) reach only the first of them.
    ''' </summary>
    Public Sub AddPreVotedQuestion(QuestionText As String, motion As String, second As String, result_status As String, notes As String)
        lstQuestions.Add(New Question With {.QuestionText = QuestionText, .QuestionOrdinal = -1, .motion = motion, .second = second, .resultStatus = result_status, .notes = notes})
    End Sub

    Public Sub SetAnswerText(QuestionOrdinal As Integer, AnswerOrdinal As Integer, AnswerText As String) Implements IExportManager.SetAnswerText
        ' The answer is keyed by the pair of question and answer ordinals. For example, (2,1) and
        ' (3,1) are separate answers, and a second call with (2,1) only replaces its text.
        If lstQuestions.Exists(Function(q) q.QuestionOrdinal = QuestionOrdinal) Then

            Dim _Answer As New Answer
            _Answer = lstAnswers.FirstOrDefault(Function(a) a.QuestionOrdinal = QuestionOrdinal And a.AnswerOrdinal = AnswerOrdinal)

            If _Answer IsNot Nothing Then
                _Answer.AnswerText = AnswerText
            Else
                lstAnswers.Add(New Answer With {.QuestionOrdinal = QuestionOrdinal, .AnswerOrdinal = AnswerOrdinal, .AnswerText = AnswerText})
            End If
        Else
            ' Answers cannot be created for a question ordinal that SetQuestion or
            ' AddPreVotedQuestion has not registered.
            Throw New System.IndexOutOfRangeException("QuestionOrdinal does not exist")
        End If
    End Sub


    ''' <summary>
    ''' Both the question and the answer must already exist; the response slide is then keyed by the
    ''' same ordinal pair.
    ''' </summary>
    Public Sub SetAnswerKeypadSerialNumbers(QuestionOrdinal As Integer, AnswerOrdinal As Integer, FilterKeypadSerialNumber As List(Of String), Optional ByVal responseSpecDetails As List(Of ResponseSpecificDetail) = Nothing) Implements IExportManager.SetAnswerKeypadSerialNumbers

        If lstQuestions.Exists(Function(q) q.QuestionOrdinal = QuestionOrdinal) Then
            If lstAnswers.Exists(Function(a) a.QuestionOrdinal = QuestionOrdinal And a.AnswerOrdinal = AnswerOrdinal) Then

                Dim _ResponseSlide As New ResponseSlide
                _ResponseSlide = lstResponseSlide.FirstOrDefault(Function(rs) rs.QuestionOrdinal = QuestionOrdinal And rs.AnswerOrdinal = AnswerOrdinal)

                If _ResponseSlide IsNot Nothing Then
                    ' On update only the serial list is replaced; responseSpecDetails is used only
                    ' when the slide is first created. The list is stored by reference, not
                    ' copied.
                    _ResponseSlide.FilterKeypadSerialNumber = FilterKeypadSerialNumber
                Else
                    lstResponseSlide.Add(New ResponseSlide With {.AnswerOrdinal = AnswerOrdinal, .QuestionOrdinal = QuestionOrdinal, .FilterKeypadSerialNumber = FilterKeypadSerialNumber, .ResponseSpecificDetails = responseSpecDetails})
                End If
            Else
                Throw New System.IndexOutOfRangeException("AnswerOrdinal does not exist")
            End If
        Else
            Throw New System.IndexOutOfRangeException("QuestionOrdinal does not exist")
        End If

    End Sub

    ''' <summary>
    ''' Upserts by filter ordinal. A new filter starts with an empty serial list, so it is usable
    ''' before SetFilterKeypadSerialNumbers is called.
    ''' </summary>
    Public Sub SetFilterText(FilterOrdinal As Integer, FilterText As String) Implements IExportManager.SetFilterText
        Dim _Filter As New Filter
        _Filter = lstFilter.FirstOrDefault(Function(a) a.Ordinal = FilterOrdinal)

        If _Filter IsNot Nothing Then
            _Filter.Text = FilterText
        Else
            lstFilter.Add(New Filter With {.Ordinal = FilterOrdinal, .Text = FilterText, .KeypadSerialNumber = New List(Of String)})
        End If
    End Sub

    ''' <summary>
    ''' Requires SetFilterText to have created the ordinal first. The whole serial list is replaced
    ''' by the passed reference.
    ''' </summary>
    Public Sub SetFilterKeypadSerialNumbers(FilterOrdinal As Integer, FilterKeypadSerialNumber As List(Of String)) Implements IExportManager.SetFilterKeypadSerialNumbers
        If lstFilter.Exists(Function(a) a.Ordinal = FilterOrdinal) Then
            Dim _filter As New Filter
            _filter = lstFilter.FirstOrDefault(Function(a) a.Ordinal = FilterOrdinal)
            _filter.KeypadSerialNumber = FilterKeypadSerialNumber
        Else
            Throw New System.IndexOutOfRangeException("FilterOrdinal does not exist")
        End If
    End Sub

    ''' <summary>
    ''' Clears filters only; other reporting lists keep their data.
    ''' </summary>
    Public Sub ClearFilters() Implements IExportManager.ClearFilters
        lstFilter.Clear()
    End Sub

    ''' <summary>
    ''' Upserts by slide ordinal. A new slide gets an empty response list that SetTextingSlideText
    ''' fills.
    ''' </summary>
    Public Sub SetTextingSlideTitle(TextingSlideOrdinal As Integer, Title As String) Implements IExportManager.SetTextingSlideTitle
        Dim _TextingSlide As New TextingSlide
        _TextingSlide = lstTextingSlide.FirstOrDefault(Function(a) a.TextingSlideOrdinal = TextingSlideOrdinal)
        If _TextingSlide IsNot Nothing Then
            _TextingSlide.Title = Title
        Else
            lstTextingSlide.Add(New TextingSlide With {.Title = Title, .TextingSlideOrdinal = TextingSlideOrdinal, .LstOFTextingSlideText = New List(Of TextingResponse)})
        End If
    End Sub

    ''' <summary>
    ''' Throws unless SetTextingSlideTitle has created the slide. Responses are keyed by keypad
    ''' serial within the slide.
    ''' </summary>
    Public Sub SetTextingSlideText(TextingSlideOrdinal As Integer, KeypadSerialNumber As String, TextDateTime As Date, Text As String) Implements IExportManager.SetTextingSlideText
        If lstTextingSlide.Exists(Function(a) a.TextingSlideOrdinal = TextingSlideOrdinal) Then
            Dim _TextingSlide As New TextingSlide
            _TextingSlide = lstTextingSlide.FirstOrDefault(Function(a) a.TextingSlideOrdinal = TextingSlideOrdinal)
            If _TextingSlide IsNot Nothing Then
                Dim _TextingResponse As New TextingResponse
                ' One response per keypad per slide: a later text from the same keypad overwrites
                ' the earlier text and its time instead of adding a second entry.
                _TextingResponse = _TextingSlide.LstOFTextingSlideText.FirstOrDefault(Function(res) res.KeypadSerialNumber = KeypadSerialNumber)
                If _TextingResponse IsNot Nothing Then
                    _TextingResponse.Text = Text
                    _TextingResponse.TextDateTime = TextDateTime
                Else
                    _TextingSlide.LstOFTextingSlideText.Add(New TextingResponse With {.KeypadSerialNumber = KeypadSerialNumber, .Text = Text, .TextDateTime = TextDateTime})
                End If
            Else
                lstTextingSlide.Add(New TextingSlide With {.Title = Text, .TextingSlideOrdinal = TextingSlideOrdinal, .LstOFTextingSlideText = New List(Of TextingResponse)})
            End If
        Else
            Throw New System.IndexOutOfRangeException("TextingSlideOrdinal does not exist")
        End If

    End Sub

    ''' <summary>
    ''' Upserts by participant ordinal. A new participant starts with an empty descriptor list for
    ''' SetParticipantDescriptorValue.
    ''' </summary>
    Public Sub SetParticipant(ParticipantOrdinal As Integer, KeypadSerialNumber As String, Weight As Decimal) Implements IExportManager.SetParticipant
        Dim _Participant As New Participant
        _Participant = lstParticipant.FirstOrDefault(Function(a) a.ParticipantOrdinal = ParticipantOrdinal)
        If _Participant IsNot Nothing Then
            _Participant.KeypadSerialNumber = KeypadSerialNumber
            _Participant.Weight = Weight
        Else
            lstParticipant.Add(New Participant With {.KeypadSerialNumber = KeypadSerialNumber, .ParticipantOrdinal = ParticipantOrdinal, .Weight = Weight, .TargetKeyValuePair = New List(Of KeyValuePair(Of String, String))})
        End If
    End Sub

    ''' <summary>
    ''' Keeps descriptorsList free of duplicates; adding "Region" twice leaves one entry.
    ''' </summary>
    Public Sub AddDescriptor(value As String)
        If Not descriptorsList.Contains(value) Then
            descriptorsList.Add(value)
        End If
    End Sub

    Public Sub clearDescriptors()
        descriptorsList.Clear()
    End Sub

    ''' <summary>
    ''' Sets a flag with no matching reset here; Initialize does not clear it either.
    ''' </summary>
    Public Sub removeTagDescriptor()
        disableTagDescriptor = True
    End Sub

    ''' <summary>
    ''' Keeps at most one value per descriptor key on the participant, then records the value in the
    ''' shared descriptor catalogue.
    ''' </summary>
    Public Sub SetParticipantDescriptorValue(ParticipantOrdinal As Integer, TargetKeyValuePair As KeyValuePair(Of String, String)) Implements IExportManager.SetParticipantDescriptorValue
        If lstParticipant.Exists(Function(a) a.ParticipantOrdinal = ParticipantOrdinal) Then
            Dim _Participant As New Participant
            _Participant = lstParticipant.FirstOrDefault(Function(a) a.ParticipantOrdinal = ParticipantOrdinal)
            If _Participant IsNot Nothing Then
                Dim _TargetDescriptorExist As KeyValuePair(Of String, String) = New KeyValuePair(Of String, String)
                ' FirstOrDefault on a KeyValuePair list returns a default pair rather than Nothing
                ' when no key matches, so the key comparison below decides between update and add.
                _TargetDescriptorExist = _Participant.TargetKeyValuePair.FirstOrDefault(Function(f) f.Key = TargetKeyValuePair.Key)

                ' Example: with [("Region","East")], passing ("Region","West") replaces index 0,
                ' giving [("Region","West")], while ("Dept","Sales") is appended. Replacing in
                ' place keeps the entry's position.
                If _TargetDescriptorExist.Key = TargetKeyValuePair.Key Then
                    '' Update the existing Descriptor
                    Dim _Index As Integer = _Participant.TargetKeyValuePair.IndexOf(_TargetDescriptorExist)
                    If _Index >= 0 Then
                        _Participant.TargetKeyValuePair(_Index) = TargetKeyValuePair
                    End If
                Else
                    '' Add a new Descriptor
                    _Participant.TargetKeyValuePair.Add(TargetKeyValuePair)
                End If
            End If
            ' Runs for both update and add, so the catalogue gains the new value but keeps values
            ' the participant no longer holds.
            SetDiscriptor(TargetKeyValuePair)
        Else
            Throw New System.IndexOutOfRangeException("ParticipantOrdinal does not exist")
        End If
    End Sub

    ''' <summary>
    ''' Stored outside the report object, so it survives Initialize.
    ''' </summary>
    Public Sub SetKeypadSnLabelText(text As String)
        KeypadSNLabel = text
    End Sub

    ''' <summary>
    ''' Both the question and the answer must already exist; only the correctness flag changes.
    ''' </summary>
    Public Sub SetAnswerIsCorrect(QuestionOrdinal As Integer, AnswerOrdinal As Integer, IsCorrect As Boolean) Implements IExportManager.SetAnswerIsCorrect
        If lstQuestions.Exists(Function(q) q.QuestionOrdinal = QuestionOrdinal) Then
            If lstAnswers.Exists(Function(a) a.QuestionOrdinal = QuestionOrdinal And a.AnswerOrdinal = AnswerOrdinal) Then

                Dim _Answer As New Answer
                _Answer = lstAnswers.FirstOrDefault(Function(a) a.QuestionOrdinal = QuestionOrdinal And a.AnswerOrdinal = AnswerOrdinal)

                If _Answer IsNot Nothing Then
                    _Answer.IsCorrectAnswer = IsCorrect
                End If
            Else
                Throw New System.IndexOutOfRangeException("AnswerOrdinal does not exist")
            End If
        Else
            Throw New System.IndexOutOfRangeException("QuestionOrdinal does not exist")
        End If
    End Sub


    ''' <summary>
    ''' Same preconditions as SetAnswerIsCorrect; only the points value changes.
    ''' </summary>
    Public Sub SetAnswerPoints(QuestionOrdinal As Integer, AnswerOrdinal As Integer, AnswerPoints As Integer) Implements IExportManager.SetAnswerPoints
        If lstQuestions.Exists(Function(q) q.QuestionOrdinal = QuestionOrdinal) Then
            If lstAnswers.Exists(Function(a) a.QuestionOrdinal = QuestionOrdinal And a.AnswerOrdinal = AnswerOrdinal) Then
                Dim _Answer As New Answer
                _Answer = lstAnswers.FirstOrDefault(Function(a) a.QuestionOrdinal = QuestionOrdinal And a.AnswerOrdinal = AnswerOrdinal)
                If _Answer IsNot Nothing Then
                    _Answer.AnswerPoints = AnswerPoints
                End If
            Else
                Throw New System.IndexOutOfRangeException("AnswerOrdinal does not exist")
            End If
        Else
            Throw New System.IndexOutOfRangeException("QuestionOrdinal does not exist")
        End If
    End Sub


    ''' <summary>
    ''' Upserts one rule per question ordinal. Unlike the answer setters, it does not check that the
    ''' question exists, so it can be called before SetQuestion.
    ''' </summary>
    Public Sub SetVotingRule(questionOrdinal As Integer, ruleType As VotingRule.VotingRuleType, passingPercentage As Decimal, ByVal isCustomSubRulePercent As Boolean, ignoreNonVoters As Boolean)
        Dim _VotingRule As VotingRule = lstVotingRule.FirstOrDefault(Function(vr) vr.QuestionOrdinal = questionOrdinal)
        If _VotingRule Is Nothing Then
            lstVotingRule.Add(New VotingRule With {
                .Rule = ruleType,
                .PassPercentag = passingPercentage,
                .IgnoreNonVoters = ignoreNonVoters,
                .QuestionOrdinal = questionOrdinal, .IsCustomSubRulePercent = isCustomSubRulePercent
            })
        Else
            _VotingRule.Rule = ruleType
            _VotingRule.PassPercentag = passingPercentage
            _VotingRule.IgnoreNonVoters = ignoreNonVoters
            _VotingRule.QuestionOrdinal = questionOrdinal
            _VotingRule.IsCustomSubRulePercent = isCustomSubRulePercent
        End If
    End Sub

    ''' <summary>
    ''' The report is built by the current report object; the settings written to it since the last
    ''' Initialize apply.
    ''' </summary>
    Public Sub Export() Implements IExportManager.Export
        _reportObject.CreateReport()
    End Sub

    ''' <summary>
    ''' Builds a catalogue of distinct values per descriptor name. For example, Region=East, then
    ''' Region=West, then Region=East gives Values [East, West].
    ''' </summary>
    Private Sub SetDiscriptor(KeyValuePair As KeyValuePair(Of String, String))
        Dim KeyName As String = KeyValuePair.Key
        Dim KeyVal As String = KeyValuePair.Value
        ' A missing value is recorded as "N/A", so participants without a value still appear under
        ' the descriptor.
        If KeyValuePair.Value Is Nothing Then
            KeyVal = "N/A"
        End If
        Dim _Descriptor As New Discriptor
        _Descriptor = lstDiscriptor.FirstOrDefault(Function(d) d.Name.Equals(KeyName))
        If _Descriptor IsNot Nothing Then

            Dim _Value As String = String.Empty
            _Value = _Descriptor.Values.FirstOrDefault(Function(val) val.Equals(KeyVal))
            ' A value already in the list leaves it unchanged; only a new value is appended.
            If _Value IsNot Nothing Then
                'Update
                _Value = KeyVal
            Else
                'Add
                _Descriptor.Values.Add(KeyVal)
            End If
        Else
            ' The first value seen for a name creates the descriptor with a one-item list.
            Dim _ValueList As New List(Of String)
            _ValueList.Add(KeyVal)
            lstDiscriptor.Add(New Discriptor With {.Name = KeyName, .Values = _ValueList})
        End If
    End Sub

    ''' <summary>
    ''' Clears the nine reporting lists that the setters fill; scalar settings and the voting report
    ''' settings are left as they are.
    ''' </summary>
    Private Sub _ResetAllReportingCollection()
        lstAnswers.Clear()
        lstResponseSlide.Clear()
        lstQuestions.Clear()
        lstTextingSlide.Clear()
        lstParticipant.Clear()
        lstDiscriptor.Clear()
        lstFilter.Clear()
        lstVotingRule.Clear()
        descriptorsList.Clear()
    End Sub

    ''' <summary>
    ''' Replaces the whole settings object, so all four flags must be passed on every call.
    ''' </summary>
    Public Sub SetVotingReportSettings(showPercentageResult As Boolean, showWeightedResult As Boolean, showFullAnswerText As Boolean, showSummary As Boolean)
        votingReportSetting = New VotingReportSettings With {.ShowPercentageResult = showPercentageResult, .ShowWeightedResult = showWeightedResult, .ShowSummary = showSummary, .ShowFullAnswerText = showFullAnswerText}
    End Sub

End Class
