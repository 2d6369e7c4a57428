Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Imports PollModels
Imports AzureBlobLibrary
Imports OutcomesModels


Partial Public Class SessionsDataStore
    Inherits GenericDataStore

    'Report and text message serialization and de-serialization

#Region "  Poll folder ------------------------------------------------------------------------"

    ''' <summary>
    ''' Builds the absolute folder for one poll's responses. It joins the active polling-session
    ''' folder, the responses subfolder, and DataStorePollFolderNamePrefix followed by the poll
    ''' number, using DataStorePathDelimiter between them. For poll 7 the last segment is the prefix
    ''' followed by "7". The session type is always PollingSession and the state is always Active
    ''' here, so this method never yields a folder under another session state.
    ''' </summary>
    Private Function GetSessionPollFolderAbsolutePath(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As Integer,
    ByVal TargetSessionKey As String,
    ByVal TargetPollID As Integer) As String
        ' Starts empty so that, if building the path throws and HandleException returns, the
        ' caller gets an empty string rather than a partial path.
        Dim ResultPath As String = ""
        Try
            ResultPath = SessionFolderAbsolutePath(TargetSubscriptionKey, CStr(TargetAppID), TargetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active) & DataStorePathDelimiter & DataStoreSessionResponsesFolderName & DataStorePathDelimiter & DataStorePollFolderNamePrefix & CStr(TargetPollID)
        Catch ex As Exception
            Call HandleException("GetSessionPollFolderAbsolutePath()", ex)
        End Try
        Return ResultPath
    End Function

    ''' <summary>
    ''' Deletes a poll's folder and everything in it. It finds the folder through
    ''' GetSessionPollFolderAbsolutePath, so deletion and path building follow one layout.
    ''' </summary>
    Private Sub DeletePollDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As Integer,
    ByVal TargetSessionKey As String,
    ByVal TargetPollID As Integer)
        Try
            Dim PollFolderPath As String = GetSessionPollFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollID)
            ' Checking first makes deleting an absent poll folder a no-op. An empty path from a
            ' failed lookup also fails this test, so nothing is removed in that case.
            If My.Computer.FileSystem.DirectoryExists(PollFolderPath) Then
                ' DeleteAllContents removes nested files and subfolders recursively. Without it,
                ' DeleteDirectory would throw on a folder that is not empty.
                My.Computer.FileSystem.DeleteDirectory(PollFolderPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
        Catch ex As Exception
            Call HandleException("DeletePollDataStore()", ex)
        End Try
    End Sub

#End Region

#Region "  Text Message serialization --------------------------------------------------------"

    ''' <summary>
    ''' Saves a text message locally first. When the store is set to Cloud, it then uploads the file
    ''' named for the message, with the message header attached as metadata.
    ''' </summary>
    Public Sub SerializeTextMessageToDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As Integer,
    ByVal TargetSessionKey As String,
    ByVal TargetTextMessage As PollModels.TextMessage)
        Try
            ' A default-constructed DateTime (midnight of 1 January, year 1) marks a message whose
            ' recording time was never set, and such a message is stamped with the current local
            ' time. Any other value is kept as given, even one far in the past. The caller's
            ' object is changed in place, so the caller sees the stamp afterwards.
            If DateTime.Compare(TargetTextMessage.RecordedDateTime, New DateTime) = 0 Then
                TargetTextMessage.RecordedDateTime = Now
            End If
            ' SerializeTextMessageToLocalDataStore handles its own exceptions through
            ' HandleException, so a failed local write stops the upload below only if
            ' HandleException rethrows.
            Call SerializeTextMessageToLocalDataStore(TargetSubscriptionKey, CStr(TargetAppID), TargetSessionKey, TargetTextMessage)
            ' In any other store location the local file is the only copy written.
            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                ' The upload call gets only a file name and a cloud folder, not the message
                ' object. The header fields travel as a NameValueCollection, and
                ' TextMessageHeaderFromMetaData turns such a collection back into a header.
                Call UploadFileToCloudDataStore(
                TextMessageToDataStoreFileName(TargetTextMessage),
                DataStoreTextMessageFolderName(TargetSubscriptionKey, CStr(TargetAppID), TargetSessionKey, PollModels.Session.SessionState.Active),
                TextMessageHeaderToMetaData(TargetTextMessage.ToTextMessageHeader))
            End If
        Catch ex As Exception
            Call HandleException("SerializeTextMessageToDataStore()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads one text message by key. In cloud mode it first downloads the file into a folder under
    ''' LocalPathRelativeToRoot for the given state. In both modes it then reads the message from
    ''' the local data store, so there is one read path.
    ''' </summary>
    Public Function DeserializeTextMessageFromDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal TargetTextMessageKey As String,
    Optional ByVal State As PollModels.Session.SessionState = Session.SessionState.Active) As PollModels.TextMessage
        Dim ResultTextMessage As PollModels.TextMessage
        If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
            ' A failed download is handled here and does not skip the local read. Any earlier
            ' local copy of the file is still read and returned.
            Try
                Call DownloadFileFromCloudDataStore(
                TextMessageKeyToDataStoreFileName(TargetTextMessageKey),
                LocalPathRelativeToRoot & "\" & DataStoreTextMessageFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, State))
            Catch ex As Exception
                ' The handler context includes the derived file name, which ties a download
                ' failure to a specific message key.
                Call HandleException("DeserializeTextMessageFromDataStore()-->DownloadFileFromCloudDataStore(" & TextMessageKeyToDataStoreFileName(TargetTextMessageKey) & ")", ex)
            End Try
        End If
        Try
            ' The local read returns Nothing when the file does not exist.
            ResultTextMessage = DeserializeTextMessageFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetTextMessageKey, State)
        Catch ex As Exception
            Call HandleException("DeserializeTextMessageFromDataStore()-->DeserializeTextMessageFromLocalDataStore()", ex)
        End Try
        ' ResultTextMessage is never initialised, so the result is Nothing if the local read threw
        ' and HandleException returned.
        DeserializeTextMessageFromDataStore = ResultTextMessage
    End Function

    ''' <summary>
    ''' Writes the message to the root folder, then the session folder, then the text-messages
    ''' subfolder, and creates that folder chain on first use. The file name comes from the
    ''' message's own TextMessageKey. The session state used for the folder is always Active,
    ''' whatever state the caller's session is in.
    ''' </summary>
    Private Sub SerializeTextMessageToLocalDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal TargetTextMessage As PollModels.TextMessage)
        Dim DataStorePath As String
        Try
            DataStorePath = SessionsDataStoreRootFolderName() & DataStorePathDelimiter
            DataStorePath &= DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active) 'instant/ActivePoll and instant/Closed use same folder
            DataStorePath &= DataStorePathDelimiter & DataStoreSessionTextMessagesFolderName
            ' CreateDirectory also creates any missing parent folders, so the first message of a
            ' new session needs no earlier setup.
            If Not My.Computer.FileSystem.DirectoryExists(DataStorePath) Then
                My.Computer.FileSystem.CreateDirectory(DataStorePath)
            End If
            Dim FileAbsolutePath As String = DataStorePath & DataStorePathDelimiter & TextMessageKeyToDataStoreFileName(TargetTextMessage.TextMessageKey)
            ' SerializeTextMessageToFile throws a wrapped exception on failure, which is caught
            ' below and passed to HandleException.
            Call SerializeTextMessageToFile(TargetTextMessage, FileAbsolutePath)
        Catch ex As Exception
            Call HandleException("SerializeTextMessageToLocalDataStore()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads from the root folder, then DataStoreTextMessageFolderName for the requested State,
    ''' then the file name derived from the key. Unlike the writer, the folder here depends on
    ''' State.
    ''' </summary>
    Private Function DeserializeTextMessageFromLocalDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal TargetTextMessageKey As String,
    ByVal State As PollModels.Session.SessionState) As PollModels.TextMessage
        Dim TargetFileName As String
        ' This empty TextMessage reaches the caller only when building the path or reading throws.
        ' A missing file replaces it with Nothing from DeserializeTextMessageFromFile.
        Dim ResultTextMessage As New TextMessage
        Try
            TargetFileName = SessionsDataStoreRootFolderName() & DataStorePathDelimiter
            TargetFileName &= DataStoreTextMessageFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, State)
            TargetFileName &= DataStorePathDelimiter & TextMessageKeyToDataStoreFileName(TargetTextMessageKey)
            ResultTextMessage = DeserializeTextMessageFromFile(TargetFileName)
        Catch ex As Exception
            Call HandleException("DeserializeTextMessageFromLocalDataStore()", ex)
        End Try
        DeserializeTextMessageFromLocalDataStore = ResultTextMessage
    End Function

    ''' <summary>
    ''' Writes the message's whole object graph with BinaryFormatter, so every type it references
    ''' must be marked serializable. File.Create replaces an existing file of the same name, so
    ''' saving the same key again overwrites the earlier message. Failures are rethrown with this
    ''' method's name and the original exception as the inner exception.
    ''' </summary>
    Private Sub SerializeTextMessageToFile(ByVal TargetTextMessage As PollModels.TextMessage, TargetFilePath As String)
        Try
            ' The path goes through ScrubbedForUseAsPathValue before the file is created. The
            ' Using block closes the stream even when serialization throws.
            Using Stream As Stream = File.Create(ScrubbedForUseAsPathValue(TargetFilePath))
                Dim Serializer As New BinaryFormatter
                Serializer.Serialize(Stream, TargetTextMessage)
            End Using
        Catch ex As Exception
            Throw New Exception("Unable to store TextMessage. [SerializeTextMessageToFile()] ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an error, when the file does not exist. Any failure while opening or
    ''' deserializing, including a type refused by the binder, is rethrown wrapped with this
    ''' method's name.
    ''' </summary>
    Private Function DeserializeTextMessageFromFile(TargetFileName As String) As PollModels.TextMessage
        Dim ResultTextMessage As PollModels.TextMessage
        Try
            If File.Exists(TargetFileName) Then
                Using Stream As Stream = File.OpenRead(TargetFileName)
                    Dim Serializer As New BinaryFormatter
                    ' The binder decides which types the stream may instantiate. Without it,
                    ' BinaryFormatter would load whatever type names the file contains.
                    Serializer.Binder = New TextMessageSerializationBinder
                    ' CType throws InvalidCastException if the file's root object is a different
                    ' permitted type, and that exception is wrapped below.
                    ResultTextMessage = CType(Serializer.Deserialize(Stream), PollModels.TextMessage)
                End Using
            End If
        Catch ex As Exception
            Throw New Exception("Unable to retrieve TextMessage. [DeserializeTextMessageFromFile()] ", ex)
        End Try
        DeserializeTextMessageFromFile = ResultTextMessage
    End Function

    ''' <summary>
    ''' Restricts the types BinaryFormatter may create while reading a text-message file to those
    ''' accepted by IsPermittedType. Any other type name aborts the whole read.
    ''' </summary>
    Private Class TextMessageSerializationBinder
        Inherits SerializationBinder

        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            ' The assembly-qualified name is resolved with throwOnError False. An unknown type
            ' therefore yields Nothing instead of a load exception, and the test below refuses it.
            Dim ResolvedType As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If ResolvedType Is Nothing OrElse Not IsPermittedType(ResolvedType) Then
                ' Throwing here stops Deserialize, and DeserializeTextMessageFromFile wraps the
                ' exception with its own message.
                Throw New SerializationException("Type not permitted in TextMessage file: " & typeName)
            End If
            Return ResolvedType
        End Function

        ''' <summary>
        ''' Checks a type recursively. Arrays are judged by their element type, and generics must be
        ''' List, BindingList or Nullable with every type argument permitted. Any other type passes
        ''' when it lives in the assembly of PollModels.TextMessage, is a primitive or an enum, or
        ''' is String, DateTime, Decimal, TimeSpan or Guid. For example, BindingList(Of String)
        ''' passes, Integer()() passes after two array steps down to Int32, and Dictionary(Of
        ''' String, Integer) fails at the definition check.
        ''' </summary>
        Private Shared Function IsPermittedType(ByVal TargetType As Type) As Boolean
            If TargetType.IsArray Then Return IsPermittedType(TargetType.GetElementType())
            If TargetType.IsGenericType Then
                Dim Definition As Type = TargetType.GetGenericTypeDefinition()
                ' Comparing open generic definitions means List(Of String) and List(Of DateTime)
                ' both match here and are told apart only by the argument loop.
                If Definition IsNot GetType(List(Of )) AndAlso Definition IsNot GetType(BindingList(Of )) AndAlso Definition IsNot GetType(Nullable(Of )) Then Return False
                ' Every argument must pass. Nullable(Of DateTime) passes because DateTime is
                ' listed, while a List of a class outside the model assembly and not in the fixed
                ' list fails.
                For Each Argument As Type In TargetType.GetGenericArguments()
                    If Not IsPermittedType(Argument) Then Return False
                Next
                Return True
            End If
            ' Testing assembly identity admits every type from the model assembly, nested types
            ' included, so new model classes deserialize without changes to this list.
            Return TargetType.Assembly Is GetType(PollModels.TextMessage).Assembly OrElse TargetType.IsPrimitive OrElse TargetType.IsEnum OrElse
                TargetType Is GetType(String) OrElse TargetType Is GetType(DateTime) OrElse TargetType Is GetType(Decimal) OrElse
                TargetType Is GetType(TimeSpan) OrElse TargetType Is GetType(Guid)
        End Function
    End Class

    ''' <summary>
    ''' Turns a text message header into metadata with one entry per header field, keyed by property
    ''' name, and ToMetaDataValue converts each value to text. TextMessageHeaderFromMetaData matches
    ''' these exact key names, so renaming a key here needs the same change there.
    ''' </summary>
    Private Function TextMessageHeaderToMetaData(ByVal TargetTextMessageHeader As TextMessageHeader) As NameValueCollection
        Dim ResultNameValueCollection As New NameValueCollection
        Try
            ResultNameValueCollection.Add("TextMessageKey", ToMetaDataValue(TargetTextMessageHeader.TextMessageKey))
            ResultNameValueCollection.Add("ParticipantKey", ToMetaDataValue(TargetTextMessageHeader.ParticipantKey))
            ResultNameValueCollection.Add("KeypadID", ToMetaDataValue(TargetTextMessageHeader.KeypadID))
            ResultNameValueCollection.Add("RecordedDateTime", ToMetaDataValue(TargetTextMessageHeader.RecordedDateTime))
            ResultNameValueCollection.Add("IsAvailableForDisplay", ToMetaDataValue(TargetTextMessageHeader.IsAvailableForDisplay))
        Catch ex As Exception
            Throw New Exception("Problem creating meta data. [TextMessageHeaderToMetaData()] ", ex)
        End Try
        TextMessageHeaderToMetaData = ResultNameValueCollection
    End Function

    ''' <summary>
    ''' Rebuilds a header from metadata by matching each key name. Unknown keys are ignored, and
    ''' absent keys leave the field at the default of a new TextMessageHeader. A conversion error in
    ''' any field aborts the whole header and is rethrown wrapped with this method's name.
    ''' </summary>
    Private Function TextMessageHeaderFromMetaData(ByVal TargetNameValueCollection As NameValueCollection) As TextMessageHeader
        Dim ResultTextMessageHeader As New TextMessageHeader
        Dim StringValue As String
        Try
            For Each Key As String In TargetNameValueCollection.AllKeys
                ' MetaDataWhenValueIsNothing marks a value that was Nothing when written, and it
                ' maps back to an empty string here. That gives "" for the two string keys. CInt,
                ' CDate and CBool cannot convert "", so the marker on KeypadID, RecordedDateTime
                ' or IsAvailableForDisplay fails the whole conversion.
                If TargetNameValueCollection(Key) = MetaDataWhenValueIsNothing Then
                    StringValue = ""
                Else
                    StringValue = TargetNameValueCollection(Key)
                End If
                Select Case Key
                    Case "TextMessageKey"
                        With ResultTextMessageHeader
                            .TextMessageKey = StringValue
                        End With
                    Case "ParticipantKey"
                        With ResultTextMessageHeader
                            .ParticipantKey = StringValue
                        End With
                    Case "KeypadID"
                        With ResultTextMessageHeader
                            ' CInt accepts numeric text such as "12" and throws
                            ' InvalidCastException for text such as "abc".
                            .KeypadID = CInt(StringValue)
                        End With
                    Case "RecordedDateTime"
                        With ResultTextMessageHeader
                            ' CDate reads the text using the current culture's date settings.
                            .RecordedDateTime = CDate(StringValue)
                        End With
                    Case "IsAvailableForDisplay"
                        With ResultTextMessageHeader
                            ' CBool accepts "True" or "False" in any letter case, and numeric text
                            ' where zero means False.
                            .IsAvailableForDisplay = CBool(StringValue)
                        End With
                End Select
            Next
        Catch ex As Exception
            Throw New Exception("Problem creating TextMessage header. [TextMessageHeaderFromMetaData()] ", ex)
        End Try
        TextMessageHeaderFromMetaData = ResultTextMessageHeader
    End Function

#End Region

#Region "  Text Messages get from data store -------------------------------------------------"

    ''' <summary>
    ''' Returns the session's text messages as a list, loading each full message by the key held in
    ''' a header list. Every load goes through DeserializeTextMessageFromDataStore, so in cloud mode
    ''' each message is downloaded before it is read.
    ''' </summary>
    Public Function GetTextMessagesFromDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal RecordedSinceDateTime As DateTime,
    ByVal MaxCount As Integer,
    ByVal GetOnlyThoseAvailableForDisplay As Boolean,
    Optional ByVal State As Session.SessionState = Session.SessionState.Active) As BindingList(Of PollModels.TextMessage)

        ' The list is created before the Try, so the caller always gets a list object, possibly
        ' empty.
        Dim ResultTextMessageList As New BindingList(Of PollModels.TextMessage)
        Try
            Dim ResultTextMessageHeaderList As New BindingList(Of TextMessageHeader)
            ResultTextMessageHeaderList = New BindingList(Of TextMessageHeader)
            Dim DescriptorName As String = String.Empty
            Dim MetaDataSearchSubstring As String = String.Empty

            'Loop through TextMessageHeader objects
            For Each TargetTextMessageHeader As TextMessageHeader In ResultTextMessageHeaderList
                Dim ResultTextMessage As PollModels.TextMessage
                ' A key whose file cannot be found locally yields Nothing, and that Nothing is
                ' still added, so the result can contain empty entries.
                ResultTextMessage = DeserializeTextMessageFromDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetTextMessageHeader.TextMessageKey, State)
                ResultTextMessageList.Add(ResultTextMessage)
            Next

        Catch ex As Exception
            ' If an error occurs partway and HandleException returns, the messages gathered so far
            ' are returned.
            Call HandleException("GetTextMessagesFromDataStore()", ex)
        End Try
        GetTextMessagesFromDataStore = ResultTextMessageList

    End Function

#End Region

#Region "  Poll Response Summary serialization --------------------------------------------------------"

    '' Poll Response Summary Report - SerializeParticipantResponseSummaryReportToFile DeserializeParticipantResponseSummaryReportFromFile

    Private Function ReportHeaderToMetaData(ByVal TargetReportHeader As ReportHeader) As NameValueCollection
        ' Turns a report header into metadata keyed by the header's property names.
        ' ReportHeaderFromMetaData must use the same names and must recognise the text
        ' ToMetaDataValue produces for the two enumerations.
        Dim ResultNameValueCollection As New NameValueCollection
        Try
            ResultNameValueCollection.Add("ReportKey", ToMetaDataValue(TargetReportHeader.ReportKey))
            ResultNameValueCollection.Add("ReportViewModelID", ToMetaDataValue(TargetReportHeader.ReportViewModelID))
            ResultNameValueCollection.Add("ReportTitle", ToMetaDataValue(TargetReportHeader.ReportTitle))
            ResultNameValueCollection.Add("ReportFileType", ToMetaDataValue(TargetReportHeader.ReportFileType))
            ResultNameValueCollection.Add("ReportURL", ToMetaDataValue(TargetReportHeader.ReportURL))
        Catch ex As Exception
            Throw New Exception("Problem creating meta data. [ReportHeaderToMetaData()] ", ex)
        End Try
        ReportHeaderToMetaData = ResultNameValueCollection
    End Function

    ''' <summary>
    ''' Rebuilds a report header from metadata. The two enumerations are matched by member name, so
    ''' "PDF" becomes ReportFileTypeEnumeration.PDF. Text matching no listed name, including the ""
    ''' that replaces MetaDataWhenValueIsNothing, leaves the field at its default. Unknown keys are
    ''' ignored. Every field is either a plain string or a name match, so empty values do not make
    ''' this parser throw, unlike TextMessageHeaderFromMetaData.
    ''' </summary>
    Private Function ReportHeaderFromMetaData(ByVal TargetNameValueCollection As NameValueCollection) As ReportHeader
        Dim ResultReportHeader As New ReportHeader
        Dim StringValue As String
        Try
            For Each Key As String In TargetNameValueCollection.AllKeys
                If TargetNameValueCollection(Key) = MetaDataWhenValueIsNothing Then
                    StringValue = ""
                Else
                    StringValue = TargetNameValueCollection(Key)
                End If
                Select Case Key
                    Case "ReportKey"
                        With ResultReportHeader
                            .ReportKey = StringValue
                        End With
                    Case "ReportViewModelID"
                        Select Case StringValue
                            Case "ParticipantResponseSummary"
                                With ResultReportHeader
                                    .ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.ParticipantResponseSummary
                                End With
                            Case "ResponsesPerAnswer"
                                With ResultReportHeader
                                    .ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.ResponsesPerAnswer
                                End With
                            Case "WeightedCorrectPerSlideBySlideGroup"
                                With ResultReportHeader
                                    .ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.WeightedCorrectPerSlideBySlideGroup
                                End With
                        End Select
                    Case "ReportTitle"
                        With ResultReportHeader
                            .ReportTitle = StringValue
                        End With
                    Case "ReportFileType"
                        Select Case StringValue
                            Case "BinaryXML"
                                With ResultReportHeader
                                    .ReportFileType = ReportHeader.ReportFileTypeEnumeration.BinaryXML
                                End With
                            Case "DOCX"
                                With ResultReportHeader
                                    .ReportFileType = ReportHeader.ReportFileTypeEnumeration.DOCX
                                End With
                            Case "PDF"
                                With ResultReportHeader
                                    .ReportFileType = ReportHeader.ReportFileTypeEnumeration.PDF
                                End With
                            Case "CSV"
                                With ResultReportHeader
                                    .ReportFileType = ReportHeader.ReportFileTypeEnumeration.CSV
                                End With
                            Case "XLSX"
                                With ResultReportHeader
                                    .ReportFileType = ReportHeader.ReportFileTypeEnumeration.XLSX
                                End With
                        End Select
                    Case "ReportURL"
                        With ResultReportHeader
                            .ReportURL = StringValue
                        End With
                End Select
            Next
        Catch ex As Exception
            Throw New Exception("Problem creating Report header. [ReportHeaderFromMetaData()] ", ex)
        End Try
        ReportHeaderFromMetaData = ResultReportHeader
    End Function

    ''' <summary>
    ''' Follows the same save pattern as text messages: write locally, then in cloud mode upload the
    ''' report file with its header as metadata. Reports are stored per session under
    ''' DataStoreReportFolderName, with no state or poll number in the path.
    ''' </summary>
    Public Sub SerializeParticipantResponseSummaryReportToDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal TargetReportKey As String,
    ByVal TargetReport As ParticipantResponseSummaryReport)
        Try
            ' The local file is named from TargetReport.ReportKey.
            Call SerializeParticipantResponseSummaryReportToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetReportKey, TargetReport)
            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                Call UploadFileToCloudDataStore(
                ReportToDataStoreFileName(TargetReport),
                DataStoreReportFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey),
                ReportHeaderToMetaData(TargetReport.ToReportHeader))
            End If
        Catch ex As Exception
            Call HandleException("SerializeParticipantResponseSummaryReportToDataStore()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a participant response summary report by key. A download failure is handled and the
    ''' local read still runs, so any earlier local copy is returned. If there is no file, the
    ''' result is Nothing.
    ''' </summary>
    Public Function DeserializeParticipantResponseSummaryReportFromDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal TargetReportKey As String) As ParticipantResponseSummaryReport
        Dim ResultReport As ParticipantResponseSummaryReport
        If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
            Try
                Call DownloadFileFromCloudDataStore(
                ReportKeyToDataStoreFileName(TargetReportKey),
                LocalPathRelativeToRoot & "\" & DataStoreReportFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey))
            Catch ex As Exception
                Call HandleException("DeserializeParticipantResponseSummaryReportFromDataStore()-->DownloadFileFromCloudDataStore(" & ReportKeyToDataStoreFileName(TargetReportKey) & ")", ex)
            End Try
        End If
        Try
            ResultReport = DeserializeParticipantResponseSummaryReportFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetReportKey)
        Catch ex As Exception
            Call HandleException("DeserializeParticipantResponseSummaryReportFromDataStore()-->DeserializeParticipantResponseSummaryReportFromLocalDataStore()", ex)
        End Try
        ' ResultReport is Nothing if the local read threw and HandleException returned.
        DeserializeParticipantResponseSummaryReportFromDataStore = ResultReport
    End Function

    ''' <summary>
    ''' Writes to the root folder, then the Active session folder, then the reports subfolder, and
    ''' creates the folders on first use. The file name is derived from the report's own ReportKey.
    ''' </summary>
    Private Sub SerializeParticipantResponseSummaryReportToLocalDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal TargetReportKey As String,
    ByVal TargetReport As ParticipantResponseSummaryReport)
        Dim DataStorePath As String
        Try
            DataStorePath = SessionsDataStoreRootFolderName() & DataStorePathDelimiter
            DataStorePath &= DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active) 'instant/ActivePoll and instant/Closed use same folder
            DataStorePath &= DataStorePathDelimiter & DataStoreSessionReportsFolderName
            If Not My.Computer.FileSystem.DirectoryExists(DataStorePath) Then
                My.Computer.FileSystem.CreateDirectory(DataStorePath)
            End If
            Dim FileAbsolutePath As String = DataStorePath & DataStorePathDelimiter & ReportKeyToDataStoreFileName(TargetReport.ReportKey)
            Call SerializeParticipantResponseSummaryReportToFile(TargetReport, FileAbsolutePath)
        Catch ex As Exception
            Call HandleException("SerializeParticipantResponseSummaryReportToLocalDataStore()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads from the root folder, then DataStoreReportFolderName, then the file name derived from
    ''' the key. A missing file yields Nothing. The new empty report is returned only if path
    ''' building or reading throws.
    ''' </summary>
    Private Function DeserializeParticipantResponseSummaryReportFromLocalDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal TargetReportKey As String) As ParticipantResponseSummaryReport
        Dim TargetFileName As String
        Dim ResultReport As New ParticipantResponseSummaryReport
        Try
            TargetFileName = SessionsDataStoreRootFolderName() & DataStorePathDelimiter
            TargetFileName &= DataStoreReportFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey)
            TargetFileName &= DataStorePathDelimiter & ReportKeyToDataStoreFileName(TargetReportKey)
            ResultReport = DeserializeParticipantResponseSummaryReportFromFile(TargetFileName)
        Catch ex As Exception
            Call HandleException("DeserializeParticipantResponseSummaryReportFromLocalDataStore()", ex)
        End Try
        DeserializeParticipantResponseSummaryReportFromLocalDataStore = ResultReport
    End Function

    ''' <summary>
    ''' Serializes the whole report object graph with BinaryFormatter. File.Create overwrites an
    ''' existing report with the same file name. Failures are rethrown wrapped, so the local-store
    ''' caller can pass them to HandleException.
    ''' </summary>
    Private Sub SerializeParticipantResponseSummaryReportToFile(ByVal TargetReport As ParticipantResponseSummaryReport, TargetFilePath As String)
        Try
            Using Stream As Stream = File.Create(ScrubbedForUseAsPathValue(TargetFilePath))
                Dim Serializer As New BinaryFormatter
                Serializer.Serialize(Stream, TargetReport)
            End Using
        Catch ex As Exception
            Throw New Exception("Unable to store Report. [SerializeParticipantResponseSummaryReportToFile()] ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the text-message reader: a missing file gives Nothing, and
    ''' ReportSerializationBinder filters the types read. A root object of another type fails the
    ''' CType and is rethrown wrapped.
    ''' </summary>
    Private Function DeserializeParticipantResponseSummaryReportFromFile(TargetFileName As String) As ParticipantResponseSummaryReport
        Dim ResultReport As ParticipantResponseSummaryReport
        Try
            If File.Exists(TargetFileName) Then
                Using Stream As Stream = File.OpenRead(TargetFileName)
                    Dim Serializer As New BinaryFormatter
                    Serializer.Binder = New ReportSerializationBinder
                    ResultReport = CType(Serializer.Deserialize(Stream), ParticipantResponseSummaryReport)
                End Using
            End If
        Catch ex As Exception
            Throw New Exception("Unable to retrieve Report. [DeserializeParticipantResponseSummaryReportFromFile()] ", ex)
        End Try
        DeserializeParticipantResponseSummaryReportFromFile = ResultReport
    End Function

#End Region

#Region "  Responses Per Answer Report - SerializeResponsesPerAnswerReportToFile DeserializeResponsesPerAnswerReportFromFile"

    ''' <summary>
    ''' Same flow as the participant summary save, for ResponsesPerAnswerReport. Both report kinds
    ''' use the same DataStoreReportFolderName and ReportKeyToDataStoreFileName, so their files
    ''' share one folder and one naming rule.
    ''' </summary>
    Public Sub SerializeResponsesPerAnswerReportToDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal TargetReportKey As String,
    ByVal TargetReport As ResponsesPerAnswerReport)
        Try
            Call SerializeResponsesPerAnswerReportToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetReportKey, TargetReport)
            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                Call UploadFileToCloudDataStore(
                ReportToDataStoreFileName(TargetReport),
                DataStoreReportFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey),
                ReportHeaderToMetaData(TargetReport.ToReportHeader))
            End If
        Catch ex As Exception
            Call HandleException("SerializeResponsesPerAnswerReportToDataStore()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Downloads in cloud mode and then reads locally, as for the other report kind. A download
    ''' failure is handled so the local read still runs.
    ''' </summary>
    Public Function DeserializeResponsesPerAnswerReportFromDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal TargetReportKey As String) As ResponsesPerAnswerReport
        Dim ResultReport As ResponsesPerAnswerReport
        If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
            Try
                Call DownloadFileFromCloudDataStore(
                ReportKeyToDataStoreFileName(TargetReportKey),
                LocalPathRelativeToRoot & "\" & DataStoreReportFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey))
            Catch ex As Exception
                Call HandleException("DeserializeResponsesPerAnswerReportFromDataStore()-->DownloadFileFromCloudDataStore(" & ReportKeyToDataStoreFileName(TargetReportKey) & ")", ex)
            End Try
        End If
        Try
            ResultReport = DeserializeResponsesPerAnswerReportFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetReportKey)
        Catch ex As Exception
            Call HandleException("DeserializeResponsesPerAnswerReportFromDataStore()-->DeserializeResponsesPerAnswerReportFromLocalDataStore()", ex)
        End Try
        ' ResultReport is Nothing if the local read threw and HandleException returned.
        DeserializeResponsesPerAnswerReportFromDataStore = ResultReport
    End Function

    ''' <summary>
    ''' Writes this report kind with the same folder layout as the participant summary writer, so
    ''' both end up in the same session reports folder.
    ''' </summary>
    Private Sub SerializeResponsesPerAnswerReportToLocalDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal TargetReportKey As String,
    ByVal TargetReport As ResponsesPerAnswerReport)
        Dim DataStorePath As String
        Try
            DataStorePath = SessionsDataStoreRootFolderName() & DataStorePathDelimiter
            DataStorePath &= DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active) 'instant/ActivePoll and instant/Closed use same folder
            DataStorePath &= DataStorePathDelimiter & DataStoreSessionReportsFolderName
            If Not My.Computer.FileSystem.DirectoryExists(DataStorePath) Then
                My.Computer.FileSystem.CreateDirectory(DataStorePath)
            End If
            Dim FileAbsolutePath As String = DataStorePath & DataStorePathDelimiter & ReportKeyToDataStoreFileName(TargetReport.ReportKey)
            Call SerializeResponsesPerAnswerReportToFile(TargetReport, FileAbsolutePath)
        Catch ex As Exception
            Call HandleException("SerializeResponsesPerAnswerReportToLocalDataStore()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the report file by key through DeserializeResponsesPerAnswerReportFromFile. If that
    ''' throws and HandleException returns, the new empty report created here is returned.
    ''' </summary>
    Private Function DeserializeResponsesPerAnswerReportFromLocalDataStore(
    ByVal TargetSubscriptionKey As String,
    ByVal TargetAppID As String,
    ByVal TargetSessionKey As String,
    ByVal TargetReportKey As String) As ResponsesPerAnswerReport
        Dim TargetFileName As String
        Dim ResultReport As New ResponsesPerAnswerReport
        Try
            TargetFileName = SessionsDataStoreRootFolderName() & DataStorePathDelimiter
            TargetFileName &= DataStoreReportFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey)
            TargetFileName &= DataStorePathDelimiter & ReportKeyToDataStoreFileName(TargetReportKey)
            ResultReport = DeserializeResponsesPerAnswerReportFromFile(TargetFileName)
        Catch ex As Exception
            Call HandleException("DeserializeResponsesPerAnswerReportFromLocalDataStore()", ex)
        End Try
        DeserializeResponsesPerAnswerReportFromLocalDataStore = ResultReport
    End Function

    ''' <summary>
    ''' Writes the report graph to a newly created or truncated file with BinaryFormatter. Failures
    ''' are rethrown wrapped, so the local-store method can pass them to HandleException.
    ''' </summary>
    Private Sub SerializeResponsesPerAnswerReportToFile(ByVal TargetReport As ResponsesPerAnswerReport, TargetFilePath As String)
        Try
            Using Stream As Stream = File.Create(ScrubbedForUseAsPathValue(TargetFilePath))
                Dim Serializer As New BinaryFormatter
                Serializer.Serialize(Stream, TargetReport)
            End Using
        Catch ex As Exception
            Throw New Exception("Unable to store Report. [SerializeResponsesPerAnswerReportToFile()] ", ex)
        End Try
    End Sub

#End Region

End Class
