Imports System.Net.Http
Imports System.Net
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports MelreTor.ViewModels.Template
Imports PollModels
Imports ClassConverter
Imports NA = Newtonsoft.Json.Linq
Imports NJ = Newtonsoft.Json
Imports ProxyAwareComponents
Imports LoggingLibrary
Imports System.ComponentModel
Imports System.IO
Imports MelreTor.ViewModels
Imports MelreTor.ViewModels.Template.QuestionViewModel
Imports CloudVoteAPIViewModels.ViewModels.Connect
Imports ObjectSerializer
Imports MelreTor.ViewModels.Polling
Imports TusClient

''' <summary>
''' Request methods create a fresh client per call and, apart from the awaited sends in the two
''' Async methods, block on .Result, so callers run them synchronously. The only state carried from
''' one call to the next lives in the Shared fields below, which is why logging in through one
''' instance makes every other instance authenticated as well.
''' </summary>
Public Class CloudVoteAPIClient

    ''' <summary>
    ''' Install folder of the running process; AppDomain.BaseDirectory normally ends with a
    ''' directory separator, which is what lets the next field append the file name without adding
    ''' one.
    ''' </summary>
    Public ConnectAppInstallDirRootPath As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' XML settings file that SetAPInAppBaseURL reads from each constructor to obtain the API and
    ''' web app base URIs; if it is missing, those URIs keep whatever value they already had.
    ''' </summary>
    Public AppConfigXMLFilePath As String = ConnectAppInstallDirRootPath & "appConfig.xml"

    ''' <summary>
    ''' Raised repeatedly by UploadPPTX with the share of bytes sent as a whole percentage, e.g. 512
    ''' of 2048 bytes gives 25.
    ''' </summary>
    Public Event UploadingPptx(percUploaded As Long)
    ''' <summary>
    ''' Raised by UploadPPTX when the resumable upload throws; the argument is the upload URL
    ''' obtained so far, which is empty when creating the upload itself failed.
    ''' </summary>
    Public Event FileUploadFailed(fileURL As String)
    ''' <summary>
    ''' Raised by AuthenticateSessionAdminUsingAccessKey immediately before it throws on a
    ''' two-factor account; handlers receive the enabled and setup flags so they can ask for a code
    ''' and call Verify2FACode.
    ''' </summary>
    Public Event TwoFactorEnabled(twoFactorAuth As LoginResponseViewModel)
    ''' <summary>
    ''' Base URI for every API request, filled by SetAPInAppBaseURL; while it is empty, the New Uri
    ''' call at the start of each request method throws, so no request is sent.
    ''' </summary>
    Private Shared _ApiBaseUri As String = String.Empty
    ''' <summary>
    ''' Base URI of the web app, used only by the template processing request at the end of
    ''' UploadPPTX.
    ''' </summary>
    Private Shared _WebAppBaseUri As String = String.Empty
    ''' <summary>
    ''' Token and user id of the logged-in user. Nothing means no login: SetDefaultHeaders then adds
    ''' no headers, and methods that read UserId or Token from it throw a NullReferenceException.
    ''' </summary>
    Private Shared _ActiveUserLoginData As LoginAPIResponseModel = Nothing
    ''' <summary>
    ''' Value of the two-factor user cookie cut out of the login response; GetQRCodeUriAndKey and
    ''' Verify2FACode send it back so the server can tie the second step to the first.
    ''' </summary>
    Private Shared _TwoFactorAuthToken As String = Nothing
    ''' <summary>
    ''' Access key and password of the last login attempt; GetSubscription copies the password into
    ''' the returned model and UploadPPTX resends both in its processing request.
    ''' </summary>
    Private Shared _ActiveUserCreds As MelreTor.ViewModels.Authentication.LoginViewModel = Nothing
    ''' <summary>
    ''' Proxy settings handed to every ProxyAwareHttpClient; being Shared, a constructor call or
    ''' SetProxyProperties on any instance changes them for all instances.
    ''' </summary>
    Private Shared _IsAutoProxy As Boolean = True
    Private Shared _proxyAddress As String = ""
    Private Shared _Proxyport As String = ""
    Private Shared _Proxyusername As String = ""
    Private Shared _Proxypasswd As String = ""
    Private Shared _UseDefaultCreds As Boolean = True
    ''' <summary>
    ''' One Shared logger under the "CloudVoteAPI" name records progress and API error details for
    ''' all instances.
    ''' </summary>
    Private Shared _Loger As Logging = New Logging("CloudVoteAPI")

    ''' <summary>
    ''' Time zone of the subscription, written after a successful login and passed to every
    ''' UTC/local date conversion; conversions made before login use the empty initial value.
    ''' </summary>
    Public Shared _CurrentSubscriptionsTimeZone As String = String.Empty

#Region "Utility Methods"

    ''' <summary>
    ''' Adds the bearer token and the desktop user-agent header only when login data exists, so
    ''' calls made before login go out without authorization. Each caller passes a freshly built
    ''' client, which keeps the headers from being added twice.
    ''' </summary>
    Private Sub SetDefaultHeaders(ByRef clientObj As ProxyAwareHttpClient)

        If _ActiveUserLoginData IsNot Nothing Then

            clientObj.DefaultRequestHeaders.Add("Authorization", "Bearer " & _ActiveUserLoginData.Token)
            clientObj.DefaultRequestHeaders.Add("M-USERAGENT", "Desktop")
        End If

    End Sub

    ''' <summary>
    ''' Loads the settings file and copies the first setting with each base URL key into the Shared
    ''' URI fields. Any exception, such as a missing or malformed file, is swallowed, leaving the
    ''' URIs unchanged (empty on first use).
    ''' </summary>
    Private Sub SetAPInAppBaseURL()
        Try
            Dim _serializer As ObjectSerializer = New ObjectSerializer
            ' The file is deserialized as a subscription settings view model, whose Settings list
            ' acts as a key/value store.
            Dim settings = _serializer.DeserializeFromFile(Of MelreTor.ViewModels.Subscription.SubscriptionSettingsGetViewModel)(AppConfigXMLFilePath)

            Dim appsettings As List(Of MelreTor.ViewModels.Setting.SettingGetViewModel) = settings.Settings

            ' Key matching uses String.Equals, so it is case-sensitive; when the key appears more
            ' than once, the first entry wins.
            Dim MelreTorBaseURLVM As IEnumerable(Of MelreTor.ViewModels.Setting.SettingGetViewModel) = appsettings.Where(Function(setting As MelreTor.ViewModels.Setting.SettingGetViewModel) setting.Key.Equals("MelreTorBaseURL"))

            If MelreTorBaseURLVM IsNot Nothing AndAlso MelreTorBaseURLVM.Count > 0 Then _ApiBaseUri = MelreTorBaseURLVM(0).Value


            ' The web app URL is found the same way, with the same first-match rule.
            Dim DorravoWebAppURLVM As IEnumerable(Of MelreTor.ViewModels.Setting.SettingGetViewModel) = appsettings.Where(Function(setting As MelreTor.ViewModels.Setting.SettingGetViewModel) setting.Key.Equals("DorravoWebAppURL"))

            If DorravoWebAppURLVM IsNot Nothing AndAlso DorravoWebAppURLVM.Count > 0 Then _WebAppBaseUri = DorravoWebAppURLVM(0).Value

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Returns the current bearer token; throws NullReferenceException when nobody is logged in.
    ''' </summary>
    Public Function GetAPIToken() As String
        Return _ActiveUserLoginData.Token
    End Function

    ''' <summary>
    ''' Builds a six-digit key from the current day of year and millisecond, each left-padded to
    ''' three digits; for example, day 45 at millisecond 7 gives "045007". Two calls in the same
    ''' millisecond of the same day give the same key.
    ''' </summary>
    Private Function GenerateNewKey() As String
        ' Assigning the Integer to a String converts it to its digits, so Length below is the
        ' digit count.
        Dim dayOfYear As String = Now.DayOfYear
        Dim ms As String = Now.Millisecond()

        Select dayOfYear.Length()
            Case 1
                dayOfYear = "00" & dayOfYear
            Case 2
                dayOfYear = "0" & dayOfYear
            ' An empty Case 3 keeps three-digit values unchanged; VB Case blocks do not fall
            ' through, so Case Else is not reached for them.
            Case 3
            ' Day of year is at most 366, so this branch only matters for values that are not 1 to
            ' 3 digits long, which then become "000".
            Case Else
                dayOfYear = "000"
        End Select

        Select ms.Length()
            Case 1
                ms = "00" & ms
            Case 2
                ms = "0" & ms
            ' Milliseconds run from 0 to 999, so three digits are kept as they are and shorter
            ' values are padded above.
            Case 3
            Case Else
                ms = "000"
        End Select

        ' Day part first, then millisecond part; both are exactly three characters, so the result
        ' is always six characters long.
        Return dayOfYear & ms

    End Function

    ''' <summary>
    ''' Fetches the subscription of the logged-in user and returns Nothing when the envelope is not
    ''' valid. It is called right after login to set the time zone and build the credential model,
    ''' and requires _ActiveUserLoginData to be set.
    ''' </summary>
    Private Function GetSubscriptionDetailsByUserId() As MelreTor.ViewModels.Subscription.SubscriptionGetViewModel

        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim subDets As MelreTor.ViewModels.Subscription.SubscriptionGetViewModel = Nothing

        Dim UserWebAPICallUriPath As String = String.Empty

        _Loger.LogInformation("GetSubscriptionDetailsByUserId", "new implementation")
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            _Loger.LogInformation("GetSubscriptionDetailsByUserId", "client API base address: " & _ApiBaseUri)

            ' The relative route below is resolved against this base address; an empty _ApiBaseUri
            ' throws here.
            client.BaseAddress = New Uri(_ApiBaseUri)

            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            ' Logs only whether a token exists, never the token value.
            _Loger.LogInformation("GetSubscriptionDetailsByUserId", "active user token: " & If(String.IsNullOrEmpty(_ActiveUserLoginData.Token), "missing", "present"))
            SetDefaultHeaders(client)
            _Loger.LogInformation("GetSubscriptionDetailsByUserId", "active user userid: " & _ActiveUserLoginData.UserId)


            ' The user id from the login result is appended to the route as is.
            UserWebAPICallUriPath = "api/subscription/details/by/user/" & _ActiveUserLoginData.UserId


            Dim response As HttpResponseMessage = client.GetAsync(UserWebAPICallUriPath).Result
            _Loger.LogInformation("GetSubscriptionDetailsByUserId", "response received: ")

            ' The body is read as a loose dictionary first so the envelope can be checked; the
            ' "data" entry stays a JSON token whose ToString yields JSON text for a second, typed
            ' deserialization.
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            _Loger.LogInformation("GetSubscriptionDetailsByUserId", "response deserialized: ")

            If APIResponse IsNot Nothing Then
                _Loger.LogInformation("GetSubscriptionDetailsByUserId", "response values count: " & APIResponse.Count)
                ' Each envelope value is written to the log to help diagnose login problems.
                For Each str As Object In APIResponse.Values
                    _Loger.LogInformation("GetSubscriptionDetailsByUserId", "response value: " & Convert.ToString(str))
                Next
            Else
                _Loger.LogInformation("GetSubscriptionDetailsByUserId", "response is nothing: ")
            End If


            If IsValidResponse(APIResponse) Then
                _Loger.LogInformation("GetSubscriptionDetailsByUserId", "Is valid response")

                ' Re-deserializes only the data part into the subscription view model.
                subDets = JsonConvert.DeserializeObject(Of MelreTor.ViewModels.Subscription.SubscriptionGetViewModel)(APIResponse("data").ToString)
            End If

        End Using

        Return subDets

    End Function


    ''' <summary>
    ''' Lists the app settings linked to the logged-in user's subscription; on a failed call the
    ''' empty list created here is returned rather than Nothing.
    ''' </summary>
    Public Function GetSubscriptionAppSettings() As List(Of MelreTor.ViewModels.Subscription.SubcriptionAppSettingAssociationViewModel)
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim subAppSettingAssociationLst As List(Of MelreTor.ViewModels.Subscription.SubcriptionAppSettingAssociationViewModel) = New List(Of MelreTor.ViewModels.Subscription.SubcriptionAppSettingAssociationViewModel)

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)
            ' The {userId} placeholder is replaced with the id from the login result, so this
            ' needs a completed login.
            Dim route As String = "api/subscription/{userId}/app-settings".Replace("{userId}", _ActiveUserLoginData.UserId)
            Dim response As HttpResponseMessage = client.GetAsync(route).Result

            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(APIResponse) Then
                subAppSettingAssociationLst = JsonConvert.DeserializeObject(Of List(Of MelreTor.ViewModels.Subscription.SubcriptionAppSettingAssociationViewModel))(APIResponse("data").ToString)
            End If

        End Using
        Return subAppSettingAssociationLst
    End Function

    ''' <summary>
    ''' Lists the app settings of a subscription plan; like the user-level call, it returns an empty
    ''' list when the envelope is invalid.
    ''' </summary>
    Public Function GetSubscriptionPlanAppSettings(planId As Integer) As List(Of MelreTor.ViewModels.Subscription.SubPlanAppSettingAssociationViewModel)
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim subAppSettingAssociationLst As List(Of MelreTor.ViewModels.Subscription.SubPlanAppSettingAssociationViewModel) = New List(Of MelreTor.ViewModels.Subscription.SubPlanAppSettingAssociationViewModel)

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)
            ' Replace takes a String, so planId is converted implicitly; plan 7 yields
            ' "api/subscription/subscription-plans/7/app-settings".
            Dim route As String = "api/subscription/subscription-plans/{id}/app-settings".Replace("{id}", planId)
            Dim response As HttpResponseMessage = client.GetAsync(route).Result

            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(APIResponse) Then
                subAppSettingAssociationLst = JsonConvert.DeserializeObject(Of List(Of MelreTor.ViewModels.Subscription.SubPlanAppSettingAssociationViewModel))(APIResponse("data").ToString)
            End If

        End Using
        Return subAppSettingAssociationLst
    End Function

    ''' <summary>
    ''' Fetches the full template list of the logged-in user; returns Nothing on failure, which
    ''' GetTemplateSessionKeys checks for.
    ''' </summary>
    Private Function GetTemplatesByUserId() As List(Of TemplateGetViewModel)

        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim temps As List(Of TemplateGetViewModel) = Nothing


        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            ' The route carries no id; the server picks the user from the bearer token added
            ' above.
            Dim response As HttpResponseMessage = client.GetAsync("api/template/list").Result

            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(APIResponse) Then
                temps = JsonConvert.DeserializeObject(Of List(Of TemplateGetViewModel))(APIResponse("data").ToString)
            End If

        End Using

        Return temps

    End Function

    ''' <summary>
    ''' Decides whether an API envelope means success. Nothing gives False. An envelope with more
    ''' than one entry is judged by its status: {"status":"Success","message":"","data":...} gives
    ''' True, any other status gives False and logs the message. A one-entry dictionary is treated
    ''' as an error body and its "error" entry is logged.
    ''' </summary>
    Private Function IsValidResponse(ByRef response As Dictionary(Of String, Object)) As Boolean

        Dim flag As Boolean = False

        If response IsNot Nothing Then

            If response.Count > 1 Then

                ' Object.Equals against a String compares text, case-sensitively, so "success"
                ' would count as a failure.
                flag = (response IsNot Nothing AndAlso response.Item("status").Equals("Success"))

                If Not flag Then _Loger.LogInformation("CloudVoteAPIClient.IsValidResponse", "API Failed status. Details: " & response("message"))

            Else

                ' A one-entry body is expected to carry an "error" entry; only that entry is read
                ' for the log.
                _Loger.LogInformation("CloudVoteAPIClient.IsValidResponse", "An error occurred at cloudvote API. Details: " & response("error"))

                flag = False
            End If

        End If

        Return flag

    End Function

    ''' <summary>
    ''' Copies template metadata from the get-view model into bindable key/value pairs, keeping
    ''' order, required flag and value type.
    ''' </summary>
    Private Function ToMetaDataKeyValuePairs(ByRef targetPairs As List(Of MelreTor.ViewModels.Template.TemplateGetMetaDataViewModel)) As BindingList(Of MetadataKeyValuePair)
        Dim ret As BindingList(Of MetadataKeyValuePair) = New BindingList(Of MetadataKeyValuePair)
        Dim part As MetadataKeyValuePair = Nothing

        For Each pair In targetPairs
            part = New MetadataKeyValuePair

            part.IsRequired = pair.IsRequired
            part.MetadataKey = pair.MetaDataKey
            part.MetadataValue = pair.MetaDataValue

            part.MetadataValueDataType = pair.ValueType

            ' Converted pairs are never restricted to a list of possible values.
            part.MustUseMetadataKeyPossibleValues = False

            ret.Add(part)
        Next


        Return ret

    End Function


    ''' <summary>
    ''' Maps template tags to session tags, keeping only name and id, in input order.
    ''' </summary>
    Private Function ToSessionTags(ByVal Tags As List(Of MelreTor.ViewModels.Template.TemplateTagGetViewModel)) As List(Of Tag)

        Dim ret As New List(Of Tag)
        Dim t As Tag
        For Each templateTag In Tags
            t = New Tag With {.Name = templateTag.Name, .TagId = templateTag.TemplateTagId}
            ret.Add(t)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Same mapping as the other overload, for the TemplateMetaDataViewModel type returned with
    ''' full template details.
    ''' </summary>
    Private Function ToMetaDataKeyValuePairs(ByRef targetPairs As List(Of MelreTor.ViewModels.Template.TemplateMetaDataViewModel)) As BindingList(Of MetadataKeyValuePair)
        Dim ret As BindingList(Of MetadataKeyValuePair) = New BindingList(Of MetadataKeyValuePair)
        Dim part As MetadataKeyValuePair = Nothing

        For Each pair In targetPairs
            part = New MetadataKeyValuePair

            part.IsRequired = pair.IsRequired
            part.MetadataKey = pair.MetaDataKey
            part.MetadataValue = pair.MetaDataValue

            part.MetadataValueDataType = pair.ValueType

            part.MustUseMetadataKeyPossibleValues = False

            ret.Add(part)
        Next


        Return ret

    End Function

    ''' <summary>
    ''' Copies one answer; the two response statistics start at zero because nothing has been polled
    ''' yet.
    ''' </summary>
    Private Function ToPollModelAnswer(ByRef targetAnswer As MelreTor.ViewModels.Template.AnswerViewModel) As PollModels.Answer

        Return New PollModels.Answer With {.AnswerGroupID = targetAnswer.AnswerGroupId, .AnswerIsCorrect = targetAnswer.AnswerIsCorrect, .AnswerOrdinal = targetAnswer.AnswerOrdinal, .AnswerPoints = targetAnswer.AnswerPoints, .AnswerText = targetAnswer.AnswerText, .AnswerWeight = targetAnswer.AnswerWeight, .LastCalculatedPercentResponseCount = 0, .LastCalculatedResponseCount = 0, .OrdinalLabelType = targetAnswer.OrdinalLabelType}

    End Function

    ''' <summary>
    ''' Converts a list of answers one by one, keeping their order.
    ''' </summary>
    Private Function ToPollModelAnswer(ByRef targetAnswers As List(Of AnswerViewModel)) As BindingList(Of PollModels.Answer)

        Dim tempResults As BindingList(Of PollModels.Answer) = New BindingList(Of PollModels.Answer)

        For Each webAnswer As MelreTor.ViewModels.Template.AnswerViewModel In targetAnswers
            tempResults.Add(ToPollModelAnswer(webAnswer))
        Next

        Return tempResults
    End Function

    ''' <summary>
    ''' Builds a poll question with only its text and converted answers; other question fields keep
    ''' their defaults.
    ''' </summary>
    Private Function ToPollModelQuestion(ByRef targetQuestion As MelreTor.ViewModels.Template.QuestionViewModel) As PollModels.Question

        Dim ret As PollModels.Question
        ret = New Question

        With ret

            .Answers = ToPollModelAnswer(targetQuestion.Answers)
            .QuestionText = targetQuestion.Text
        End With

        Return ret

    End Function

    ''' <summary>
    ''' Maps a template slide from the API onto a poll slide, including comparison and filter
    ''' ordinals, media URLs and polling flags.
    ''' </summary>
    Private Function ToPollModelSlide(ByRef targetSlide As MelreTor.ViewModels.Template.SlideDetailViewModel) As PollModels.Slide

        Dim ret As PollModels.Slide = New PollModels.Slide

        With ret
            .MasterSlideExternalID = targetSlide.SlideId
            .CompareSlide1Ordinal = targetSlide.CompareSlide1Ordinal
            .CompareSlide2Ordinal = targetSlide.CompareSlide2Ordinal
            .FilterAnswerOrdinal = targetSlide.FilterAnswerOrdinal
            .FilteredSlideOrdinal = targetSlide.FilteredSlideOrdinal
            .FilterSlideOrdinal = targetSlide.FilterSlideOrdinal
            .MasterSlideKey = targetSlide.MasterSlideKey
            .MediaAssetKey = targetSlide.MediaAssetKey
            ' A must-vote slide gets disposition 1 and every other slide 0; IIf evaluates both
            ' values, which is harmless here because they are constants.
            .PollingDisposition = CType(IIf(targetSlide.IsMustVote, 1, 0), PollModels.Slide.PollingDispositionEnumeration)
            ' A slide without questions still gets an empty Question object, so code reading
            ' slide.Question does not meet Nothing; only the first question of a slide is used.
            If targetSlide.Questions Is Nothing OrElse targetSlide.Questions.Count = 0 Then
                .Question = New Question
            Else
                .Question = ToPollModelQuestion(targetSlide.Questions(0))
            End If

            .ResponseCollectionType = targetSlide.ResponseCollection
            ' Slide groups are not received from the API, so every converted slide is put in group
            ' 0.
            .SlideGroupID = 0
            .SlideOrdinal = targetSlide.SlideOrdinal
            ' The slide type follows the precedence of GetSlideType, not just the numeric
            ' SlideType sent by the API.
            .SlideType = GetSlideType(targetSlide)

            .SlideImageURL = targetSlide.URL
            .IsVideoSlide = targetSlide.IsVideoSlide
            .SlideVideoUrl = targetSlide.VideoURL

            .IsAudioSlide = targetSlide.HasAudio
            .SlideAudioUrl = targetSlide.AudioURL
            .IsTimeline = targetSlide.IsTimeline
            .IsVisible = targetSlide.IsVisible
            .AllowRepeatSelection = targetSlide.AllowRepeatSelection
            .MaxParticipantResponse = targetSlide.MaxParticipantResponse
            ' "variable" in any letter case gives 0; anything else, including a missing value,
            ' gives 1. For example "Variable" gives 0 and "fixed" gives 1.
            .MaxResponseType = If(targetSlide.MaxParticipantResponseType IsNot Nothing AndAlso targetSlide.MaxParticipantResponseType.Equals("variable", StringComparison.OrdinalIgnoreCase), 0, 1)


        End With


        Return ret

    End Function

    ''' <summary>
    ''' Chooses the slide type with fixed precedence: timeline, then video, then audio, then
    ''' multi-vote, then the numeric SlideType. A slide flagged both as timeline and video is
    ''' therefore a Timeline slide.
    ''' </summary>
    Private Function GetSlideType(ByVal webSlideViewModel As MelreTor.ViewModels.Template.SlideDetailViewModel) As PollModels.Slide.SlideTypeEnumeration

        If webSlideViewModel.IsTimeline Then
            Return Slide.SlideTypeEnumeration.Timeline
        ElseIf webSlideViewModel.IsVideoSlide Then
            Return Slide.SlideTypeEnumeration.Video
        ElseIf webSlideViewModel.HasAudio Then
            Return Slide.SlideTypeEnumeration.Audio
        ElseIf webSlideViewModel.IsMultiVote Then
            Return Slide.SlideTypeEnumeration.MultiVote
        Else
            ' The numeric type from the API is cast to the enumeration without a range check.
            Return CType(webSlideViewModel.SlideType, Slide.SlideTypeEnumeration)
        End If

    End Function

    ''' <summary>
    ''' Maps a polled slide onto a poll slide with only id, poll ordinal, image URL and slide
    ''' ordinal; the result is used to rebuild a summary of past polling.
    ''' </summary>
    Private Function ToPollModelSlide(ByRef targetSlide As MelreTor.ViewModels.Polling.PolledSlideDetailViewModel) As PollModels.Slide

        Dim ret As PollModels.Slide = New PollModels.Slide

        With ret
            .MasterSlideExternalID = targetSlide.SlideId
            .PollOrdinal = targetSlide.PollOrdinal
            .SlideImageURL = targetSlide.ImageURL
            .SlideOrdinal = targetSlide.SlideOrdinal

        End With

        Return ret

    End Function

    ''' <summary>
    ''' Counts responses per answer ordinal for ordinals 1 to 10, giving a ten-entry list at indexes
    ''' 0 to 9. For ordinals 1, 1 and 3 the list starts 2, 0, 1 followed by seven zeros; ordinals
    ''' outside 1 to 10 are not counted anywhere.
    ''' </summary>
    Private Function GetResponsesPerAnswer(ByVal responses As List(Of MelreTor.ViewModels.Polling.ParticipantResponseViewModel)) As BindingList(Of Integer)

        Dim ret As BindingList(Of Integer) = New BindingList(Of Integer)
        Dim cnt As Integer

        For i As Integer = 0 To 9


            ' Each pass scans the whole response list, so the cost is ten passes over the
            ' responses.
            cnt = responses.Where(Function(response As MelreTor.ViewModels.Polling.ParticipantResponseViewModel) response.AnswerOrdinal = i + 1).Count()
            ret.Add(cnt)
        Next

        Return ret

    End Function

    ''' <summary>
    ''' Builds a poll result for one polled slide from its ordinal, answer count and per-answer
    ''' counts.
    ''' </summary>
    Private Function ToPollModelPoll(ByRef targetSlide As MelreTor.ViewModels.Polling.PolledSlideDetailViewModel) As PollModels.Poll

        Dim ret As PollModels.Poll = New PollModels.Poll(targetSlide.PollOrdinal, False)
        ' Slide ordinal is fixed to 1 on each converted poll; the poll ordinal passed to the
        ' constructor is also set on the property below.
        ret.SlideOrdinal = 1
        ret.PollOrdinal = targetSlide.PollOrdinal
        ret.PollAnswerCount = targetSlide.PollAnswerCount
        ret.ResponsesPerAnswer = GetResponsesPerAnswer(targetSlide.ParticipantsResponse)
        ' Only top-level DateTime properties of the new poll are converted; see
        ' ConvertDatePropertiesFromUTCToLocal.
        ConvertDatePropertiesFromUTCToLocal(ret)
        Return ret

    End Function

    ''' <summary>
    ''' Converts polled slides to polls, one per slide, in input order.
    ''' </summary>
    Private Function ToPollModelPoll(ByRef targetSlides As List(Of MelreTor.ViewModels.Polling.PolledSlideDetailViewModel)) As BindingList(Of PollModels.Poll)

        Dim ret As BindingList(Of PollModels.Poll) = New BindingList(Of PollModels.Poll)

        For Each polledSlide In targetSlides
            ret.Add(ToPollModelPoll(polledSlide))
        Next

        Return ret

    End Function

    ''' <summary>
    ''' Converts template slides in input order, so the slide ordinals sent by the API are kept as
    ''' they are.
    ''' </summary>
    Private Function ToPollModelSlide(ByRef targetSlides As List(Of MelreTor.ViewModels.Template.SlideDetailViewModel)) As BindingList(Of PollModels.Slide)

        Dim ret As BindingList(Of PollModels.Slide) = New BindingList(Of PollModels.Slide)

        For Each slideDetail In targetSlides
            ret.Add(ToPollModelSlide(slideDetail))
        Next

        Return ret

    End Function

    ''' <summary>
    ''' Converts polled slides in input order, matching the order used for the poll list built from
    ''' the same slides.
    ''' </summary>
    Private Function ToPollModelSlide(ByRef targetSlides As List(Of MelreTor.ViewModels.Polling.PolledSlideDetailViewModel)) As BindingList(Of PollModels.Slide)

        Dim ret As BindingList(Of PollModels.Slide) = New BindingList(Of PollModels.Slide)

        For Each polledSlide In targetSlides
            ret.Add(ToPollModelSlide(polledSlide))
        Next

        Return ret

    End Function


    ''' <summary>
    ''' Turns full template details into an editable template session: fixed non-polling state, web
    ''' input, edit mode, converted metadata, tags, slides and audience view, and template settings.
    ''' </summary>
    Private Function ToPollModelSession(ByRef templateViewModelObj As MelreTor.ViewModels.Template.TemplateViewModel) As PollModels.Session

        Dim ret As PollModels.Session = New PollModels.Session
        Dim converter As New TemplateSettingsConverter
        ' Dates are shifted to local time before they are copied, so LastModifiedDate and
        ' CreatedDate below are already local.
        ConvertDatePropertiesFromUTCToLocal(templateViewModelObj)

        With ret
            .ActivePollSlideMediaAssetLocator = String.Empty
            ' The session opens on its first slide.
            .ActivePollSlideOrdinal = 1
            .AudienceView = ToPollModelAudienceView(templateViewModelObj.AudienceView)
            .IsRemoteControlEnabled = False
            .IsTemplateSession = True
            .LastModifiedDate = templateViewModelObj.LastModifiedDate
            .MetadataKeyValuePairs = ToMetaDataKeyValuePairs(templateViewModelObj.TemplateMetaData)
            .Tags = ToSessionTags(templateViewModelObj.TemplateTags)
            .PollingState = PollModels.Session.PollingStateEnumeration.NotPolling
            .ResponseInputType = PollModels.Session.ResponseInputTypeEnumeration.Web

            ' The template id serves as both the template key and the session key of a template
            ' session.
            .TemplateSessionKey = templateViewModelObj.TemplateId
            .SessionKey = templateViewModelObj.TemplateId
            .SessionName = templateViewModelObj.TemplateName
            .SessionType = PollModels.Session.SessionTypeEnumeration.Template
            .Slides = ToPollModelSlide(templateViewModelObj.Slides)
            .SlideShowState = PollModels.Session.SlideShowStateEnumeration.Edit
            .WebParticipantCount = 0
            .CreatedDate = templateViewModelObj.CreatedDate

            ' Missing settings, or settings without the tenth chart color, are replaced by server
            ' defaults; this costs an extra HTTP request through GetDefaultTemplateSettings.
            If templateViewModelObj.TemplateSettings Is Nothing OrElse templateViewModelObj.TemplateSettings.ChartOption10Color Is Nothing Then
                .TemplateSettings = converter.ConvertApiViewModelsTemplateSettings(GetDefaultTemplateSettings())
            Else
                .TemplateSettings = converter.ConvertApiViewModelsTemplateSettings(templateViewModelObj.TemplateSettings)
            End If
        End With
        ' Dates inside the converted settings are converted separately because the conversion
        ' above only touches the template's own top-level properties.
        ConvertDatePropertiesFromUTCToLocal(ret.TemplateSettings)
        ' Called after every field, including slides and settings, has been assigned.
        ret.UpdateTemplateType()

        Return ret

    End Function

    ''' <summary>
    ''' Turns polling data details into a read-only summary session in polling state, with one poll
    ''' and one slide per polled slide.
    ''' </summary>
    Private Function ToPollModelSession(ByRef pollingDataViewModelObj As MelreTor.ViewModels.Polling.PollingDataDetailsViewModel) As PollModels.Session

        Dim ret As PollModels.Session = New PollModels.Session

        With ret

            .ActivePollSlideOrdinal = 1
            .IsTemplateSession = False
            .LastModifiedDate = pollingDataViewModelObj.LastModifiedDate
            .MetadataKeyValuePairs = ToMetaDataKeyValuePairs(pollingDataViewModelObj.TemplateMetaData)
            ' The polling data id is used both as the original and the current session key, while
            ' the template id is kept apart as the template key.
            .OriginalSessionKey = pollingDataViewModelObj.PollingDataId
            .SessionKey = pollingDataViewModelObj.PollingDataId
            .PollingState = PollModels.Session.PollingStateEnumeration.Polling
            .ResponseInputType = PollModels.Session.ResponseInputTypeEnumeration.Web

            .TemplateSessionKey = pollingDataViewModelObj.TemplateId
            .SessionName = pollingDataViewModelObj.TemplateName
            .SessionType = PollModels.Session.SessionTypeEnumeration.PollingData
            ' Polls and Slides are built from the same list in the same order, so index i of each
            ' describes the same polled slide.
            .Polls = ToPollModelPoll(pollingDataViewModelObj.PolledSlides)
            .Slides = ToPollModelSlide(pollingDataViewModelObj.PolledSlides)
            .SlideShowState = PollModels.Session.SlideShowStateEnumeration.Summary
            .DatePollStarted = pollingDataViewModelObj.StartDate

        End With

        ' Here dates are converted after copying, on the finished session's own top-level
        ' properties.
        ConvertDatePropertiesFromUTCToLocal(ret)
        Return ret

    End Function


    ''' <summary>
    ''' Copies the chart colours and graph type of the audience view and fills the remaining display
    ''' fields with fixed defaults.
    ''' </summary>
    Private Function ToPollModelAudienceView(ByRef targetAudienceView As MelreTor.ViewModels.Template.AudienceViewModel) As PollModels.AudienceView
        Dim ret As New AudienceView

        ' A missing view becomes an empty one so the copies below read default values. Because the
        ' parameter is ByRef, VB also writes the new object back to the caller's argument,
        ' including a property such as the template's AudienceView.
        If targetAudienceView Is Nothing Then
            targetAudienceView = New MelreTor.ViewModels.Template.AudienceViewModel
        End If

        ret.AnswerLabelType = AudienceView.AnswerLabelTypeEnumeration.Alphabetic ' set this to default, because we are receiving chart options only from the server, answer labels are not available there
        ret.AudienceMessage = String.Empty
        ret.BackgroundStyle = targetAudienceView.BackgroundStyle
        ret.ClosedStateMessage = String.Empty
        ret.DataPoint1ForegroundRed = targetAudienceView.DataPoint1ForegroundRed
        ret.DataPoint1ForegroundGreen = targetAudienceView.DataPoint1ForegroundGreen
        ret.DataPoint1ForegroundBlue = targetAudienceView.DataPoint1ForegroundBlue
        ret.DataPoint2ForegroundRed = targetAudienceView.DataPoint2ForegroundRed
        ret.DataPoint2ForegroundGreen = targetAudienceView.DataPoint2ForegroundGreen
        ret.DataPoint2ForegroundBlue = targetAudienceView.DataPoint2ForegroundBlue
        ret.DataPoint3ForegroundRed = targetAudienceView.DataPoint3ForegroundRed
        ret.DataPoint3ForegroundGreen = targetAudienceView.DataPoint3ForegroundGreen
        ret.DataPoint3ForegroundBlue = targetAudienceView.DataPoint3ForegroundBlue
        ret.DataPoint4ForegroundRed = targetAudienceView.DataPoint4ForegroundRed
        ret.DataPoint4ForegroundGreen = targetAudienceView.DataPoint4ForegroundGreen
        ret.DataPoint4ForegroundBlue = targetAudienceView.DataPoint4ForegroundBlue
        ret.DataPoint5ForegroundRed = targetAudienceView.DataPoint5ForegroundRed
        ret.DataPoint5ForegroundGreen = targetAudienceView.DataPoint5ForegroundGreen
        ret.DataPoint5ForegroundBlue = targetAudienceView.DataPoint5ForegroundBlue
        ret.DataPoint6ForegroundRed = targetAudienceView.DataPoint6ForegroundRed
        ret.DataPoint6ForegroundGreen = targetAudienceView.DataPoint6ForegroundGreen
        ret.DataPoint6ForegroundBlue = targetAudienceView.DataPoint6ForegroundBlue
        ret.DataPoint7ForegroundRed = targetAudienceView.DataPoint7ForegroundRed
        ret.DataPoint7ForegroundGreen = targetAudienceView.DataPoint7ForegroundGreen
        ret.DataPoint7ForegroundBlue = targetAudienceView.DataPoint7ForegroundBlue
        ret.DataPoint8ForegroundRed = targetAudienceView.DataPoint8ForegroundRed
        ret.DataPoint8ForegroundGreen = targetAudienceView.DataPoint8ForegroundGreen
        ret.DataPoint8ForegroundBlue = targetAudienceView.DataPoint8ForegroundBlue
        ret.DataPoint9ForegroundRed = targetAudienceView.DataPoint9ForegroundRed
        ret.DataPoint9ForegroundGreen = targetAudienceView.DataPoint9ForegroundGreen
        ret.DataPoint9ForegroundBlue = targetAudienceView.DataPoint9ForegroundBlue
        ret.DataPoint10ForegroundRed = targetAudienceView.DataPoint10ForegroundRed
        ret.DataPoint10ForegroundGreen = targetAudienceView.DataPoint10ForegroundGreen
        ret.DataPoint10ForegroundBlue = targetAudienceView.DataPoint10ForegroundBlue
        ret.DropShadowRed = 0 ' set this to default, because we are receiving chart options only from the server
        ret.DropShadowGreen = 0 ' set this to default, because we are receiving chart options only from the server
        ret.DropShadowBlue = 0 ' set this to default, because we are receiving chart options only from the server
        ret.DisplayOnSecondaryScreen = False
        ret.ForegroundRed = targetAudienceView.ForegroundRed
        ret.ForegroundGreen = targetAudienceView.ForegroundGreen
        ret.ForegroundBlue = targetAudienceView.ForegroundBlue
        ret.GraphType = targetAudienceView.GraphType
        ret.HighlightAnswerOrdinals = String.Empty
        ret.IdleStateMessage = String.Empty
        ret.IsResponseCounterVisible = False
        ret.NonPollingMessageText = String.Empty
        ' Fixed prompt shown while voting is open; the server does not supply one.
        ret.OpenStateMessage = "Please Vote Now"

        ' Response summaries start hidden.
        ret.ResponseSummaryViewType = AudienceView.ResponseSummaryViewTypeEnumeration.HideResponseSummary

        Return ret
    End Function

#End Region

#Region "Get"
    ''' <summary>
    ''' Looks up the open polling for a join access key without a bearer token, sending only the
    ''' desktop user-agent header, and returns the raw envelope for callers to check.
    ''' </summary>
    Private Function GetOpenPollingDetailsByAccessKey(ByVal joinAccessKey As String) As Dictionary(Of String, Object)
        Dim APIResponse As Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            client.DefaultRequestHeaders.Add("M-USERAGENT", "Desktop")
            Dim response As HttpResponseMessage = client.GetAsync("api/polling/open/details/by/accesskey/" & joinAccessKey).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

        End Using

        Return APIResponse
    End Function


    ''' <summary>
    ''' Starts a polling session
    ''' </summary>
    ''' <param name="templateId">POLLING data Id that that be used to start polling associated to a template</param>
    ''' <param name="accessKey">Access key assigned to the template. (Could maybe be removed since a polling data created by back door can have no access key)</param>
    ''' <param name="participantListId">Participant list to poll with; 0 starts polling without a participant list</param>
    Public Function StartPolling(ByRef templateId As Integer, ByRef accessKey As String, Optional ByVal participantListId As Integer = 0) As PollingViewModel
        ' Starts polling on the server and returns its polling view model. When the start fails,
        ' it falls back to the id of a polling still open under accessKey, leaving the other
        ' fields at their defaults; that id is 0 when none is open.
        Dim ret As PollingViewModel = New PollingViewModel
        Dim APIResponse As Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            Dim response As HttpResponseMessage
            ' A positive participant list id selects the participant-list route, which takes a
            ' small view model; 0 or less posts just the template id.
            If participantListId > 0 Then
                Dim pollingStart As New MelreTor.ViewModels.Polling.PollingStartViewModel
                pollingStart.templateId = templateId
                pollingStart.participantListId = participantListId
                response = client.PostAsJsonAsync("api/polling/with/pl/start", pollingStart).Result
            Else
                ' The body is the bare integer serialized as JSON, e.g. 12.
                response = client.PostAsJsonAsync("api/polling/start", templateId).Result
            End If
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            ' Success yields the new polling; otherwise the access-key lookup recovers an open
            ' polling id.
            If IsValidResponse(APIResponse) Then
                ret = JsonConvert.DeserializeObject(Of PollingViewModel)(APIResponse("data").ToString)
            Else
                'Something went wrong so we try to go back to an old polling session that is still open. (If there are any)
                ret.PollingDataId = GetPollingDataId(accessKey)

            End If

        End Using

        Return ret

    End Function

    ''' <summary>
    ''' Converts all properties that are a Date from UTC to the local time zone
    ''' </summary>
    ''' <param name="obj">Object that contains DateTime property</param>
    Private Sub ConvertDatePropertiesFromUTCToLocal(ByRef obj As Object)
        ' Shifts each writable top-level DateTime property of obj from UTC to the subscription
        ' time zone. Nothing is ignored.
        If obj IsNot Nothing Then

            ' Only public properties of obj itself are visited; nested objects and lists are left
            ' alone, which is why callers convert slides and responses separately.
            For Each p As Reflection.PropertyInfo In obj.GetType.GetProperties
                ' Matching on the type name means Nullable(Of DateTime) properties, whose type
                ' name is Nullable`1, are not converted.
                If p.PropertyType.Name.Equals("DateTime", StringComparison.Ordinal) Then
                    Try
                        ' A failure on one property, such as a read-only property rejecting
                        ' SetValue, is swallowed and the loop continues with the next.
                        p.SetValue(obj, MelreTor.ViewModels.Helper.Utility.ConvertDateTimeFromUTCToLocalTimeZone(CDate(p.GetValue(obj)), _CurrentSubscriptionsTimeZone))
                    Catch ex As Exception
                    End Try
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Converts all properties that are a DateTime to the UTC format
    ''' </summary>
    ''' <param name="pollingData">Polling data that contains DateTime properties</param>
    Private Sub ConvertPollDataObjToUTCFromLocal(ByRef pollingData As MelreTor.ViewModels.Polling.PolledDataViewModel)
        ' Converts a polling data tree to UTC in place: the root, each polled slide, each slide's
        ' participant responses, then each session message. The object passed in is changed, so
        ' converting it twice shifts it twice.
        ConvertDatePropertiesToUTCFromLocal(pollingData)
        For Each polledSlide As MelreTor.ViewModels.Polling.PolledSlideViewModel In pollingData.PolledSlidesViewModel
            ConvertDatePropertiesToUTCFromLocal(polledSlide)
            For Each participantResponse As ParticipantResponseViewModel In polledSlide.ParticipantsResponse
                ConvertDatePropertiesToUTCFromLocal(participantResponse)
            Next
        Next

        For Each psm As PollingSessionMessageViewModel In pollingData.PollingSessionMessagesViewModel
            ConvertDatePropertiesToUTCFromLocal(psm)
        Next
    End Sub


    ''' <summary>
    ''' Converts all properties that are a DateTime to the UTC format
    ''' </summary>
    ''' <param name="obj">Obj that contains DateTime property</param>
    Private Sub ConvertDatePropertiesToUTCFromLocal(ByRef obj As Object)
        ' Shifts each top-level DateTime property from the subscription time zone to UTC; unlike
        ' the reverse conversion there is no Nothing check, so a Nothing argument throws at
        ' GetType.
        For Each p As Reflection.PropertyInfo In obj.GetType.GetProperties
            If p.PropertyType.Name.Equals("DateTime", StringComparison.Ordinal) Then
                Try
                    p.SetValue(obj, MelreTor.ViewModels.Helper.Utility.ConvertDateTimeFromLocalTimeZoneToUTC(CDate(p.GetValue(obj)), _CurrentSubscriptionsTimeZone))

                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gets template settings using the subscription internally.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetSubscriptionTemplateSettingVM() As TemplateSettingGetViewModel
        ' Returns an empty settings view model when the call fails, and server defaults when the
        ' call succeeds with no data.
        Dim ret As TemplateSettingGetViewModel = New TemplateSettingGetViewModel
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        ' Reading UserId first means this throws before any request when nobody is logged in.
        Dim userId As String = _ActiveUserLoginData.UserId

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/subscription/template/settings/" & userId).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                ret = JsonConvert.DeserializeObject(Of TemplateSettingGetViewModel)(APIResponse("data").ToString)
                If ret Is Nothing Then
                    ret = GetDefaultTemplateSettings()
                End If
            End If
        End Using

        Return ret
    End Function

    ''' <summary>
    ''' Gets default template settings.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetDefaultTemplateSettings() As TemplateSettingGetViewModel
        ' Fetches default template settings; on failure the empty view model created here is
        ' returned, never Nothing.
        Dim ret As TemplateSettingGetViewModel = New TemplateSettingGetViewModel
        Dim APIResponse As Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/template/settings/default").Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                ret = JsonConvert.DeserializeObject(Of TemplateSettingGetViewModel)(APIResponse("data").ToString)
            End If
        End Using

        Return ret
    End Function


#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Reloads the base URIs from the settings file and then overwrites the Shared proxy settings,
    ''' so creating an instance changes proxy settings for all instances.
    ''' </summary>
    Public Sub New(ByVal autoProxyFlag As Boolean, Optional ByVal proxyAddress As String = "", Optional ByVal port As String = "", Optional ByVal username As String = "", Optional ByVal passwd As String = "", Optional ByVal useDefaultCreds As Boolean = True)
        SetAPInAppBaseURL()
        _IsAutoProxy = autoProxyFlag
        _proxyAddress = proxyAddress
        _Proxyport = port
        _Proxyusername = username
        _Proxypasswd = passwd
    End Sub
    ''' <summary>
    ''' Reloads the base URIs only; proxy settings stay as previously set, which is automatic proxy
    ''' on first use.
    ''' </summary>
    Public Sub New()
        SetAPInAppBaseURL()
    End Sub
    ''' <summary>
    ''' Changes the Shared proxy settings without touching the base URIs; clients created afterwards
    ''' by any instance use the new values.
    ''' </summary>
    Public Sub SetProxyProperties(ByVal autoProxyFlag As Boolean, Optional ByVal proxyAddress As String = "", Optional ByVal port As String = "", Optional ByVal username As String = "", Optional ByVal passwd As String = "", Optional ByVal useDefaultCreds As Boolean = True)
        _IsAutoProxy = autoProxyFlag
        _proxyAddress = proxyAddress
        _Proxyport = port
        _Proxyusername = username
        _Proxypasswd = passwd
    End Sub
    ''' <summary>
    ''' Lists summary info for the user's own templates with dates moved to local time; returns
    ''' Nothing when the envelope is invalid.
    ''' </summary>
    Public Function GetTemplatesInfoByUserId() As List(Of TemplateGetInfoViewModel)

        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim templs As List(Of TemplateGetInfoViewModel) = Nothing

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            ' The user comes from the bearer token, not from the route.
            Dim response As HttpResponseMessage = client.GetAsync("api/template/list/info").Result

            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(APIResponse) Then
                templs = JsonConvert.DeserializeObject(Of List(Of TemplateGetInfoViewModel))(APIResponse("data").ToString)
                ' Each item is converted separately because the converter does not descend into
                ' lists.
                For Each templ As MelreTor.ViewModels.Template.TemplateGetInfoViewModel In templs
                    ConvertDatePropertiesFromUTCToLocal(templ)
                Next
            End If

        End Using

        Return templs

    End Function

    ''' <summary>
    ''' Lists templates shared within the given subscription, converted to local time; Nothing on
    ''' failure.
    ''' </summary>
    Public Function GetSharedTemplatesInfo(subscriptionId As Integer) As List(Of TemplateGetInfoViewModel)

        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim templs As List(Of TemplateGetInfoViewModel) = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/template/shared/list/info/" & subscriptionId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                templs = JsonConvert.DeserializeObject(Of List(Of TemplateGetInfoViewModel))(APIResponse("data").ToString)
                For Each templ As MelreTor.ViewModels.Template.TemplateGetInfoViewModel In templs
                    ConvertDatePropertiesFromUTCToLocal(templ)
                Next
            End If
        End Using
        Return templs
    End Function

    ''' <summary>
    ''' Lists templates of child subscriptions under the given subscription, converted to local
    ''' time; Nothing on failure.
    ''' </summary>
    Public Function GetChildTemplatesInfo(subscriptionId As Integer) As List(Of TemplateGetInfoViewModel)
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim templs As List(Of TemplateGetInfoViewModel) = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/template/list/info/child/" & subscriptionId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                templs = JsonConvert.DeserializeObject(Of List(Of TemplateGetInfoViewModel))(APIResponse("data").ToString)
                For Each templ As MelreTor.ViewModels.Template.TemplateGetInfoViewModel In templs
                    ConvertDatePropertiesFromUTCToLocal(templ)
                Next
            End If

        End Using

        Return templs
    End Function

    ''' <summary>
    ''' Archived counterpart of GetSharedTemplatesInfo, with the same conversion and failure result.
    ''' </summary>
    Public Function GetSharedArchivedTemplatesInfo(subscriptionId As Integer) As List(Of TemplateGetInfoViewModel)
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim templs As List(Of TemplateGetInfoViewModel) = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/template/archived/shared/list/info/" & subscriptionId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                templs = JsonConvert.DeserializeObject(Of List(Of TemplateGetInfoViewModel))(APIResponse("data").ToString)
                For Each templ As MelreTor.ViewModels.Template.TemplateGetInfoViewModel In templs
                    ConvertDatePropertiesFromUTCToLocal(templ)
                Next
            End If
        End Using
        Return templs
    End Function

    ''' <summary>
    ''' Archived counterpart of GetChildTemplatesInfo, with the same conversion and failure result.
    ''' </summary>
    Public Function GetChildArchivedTemplatesInfo(subscriptionId As Integer) As List(Of TemplateGetInfoViewModel)
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim templs As List(Of TemplateGetInfoViewModel) = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/template/archived/list/info/child/" & subscriptionId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                templs = JsonConvert.DeserializeObject(Of List(Of TemplateGetInfoViewModel))(APIResponse("data").ToString)
                For Each templ As MelreTor.ViewModels.Template.TemplateGetInfoViewModel In templs
                    ConvertDatePropertiesFromUTCToLocal(templ)
                Next
            End If

        End Using

        Return templs

    End Function

    ''' <summary>
    ''' Lists the user's archived templates, converted to local time; Nothing on failure.
    ''' </summary>
    Public Function GetArchivedTemplatesInfoByUserId() As List(Of TemplateGetInfoViewModel)

        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim templs As List(Of TemplateGetInfoViewModel) = Nothing

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            Dim response As HttpResponseMessage = client.GetAsync("api/template/archived/list/info").Result

            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(APIResponse) Then
                templs = JsonConvert.DeserializeObject(Of List(Of TemplateGetInfoViewModel))(APIResponse("data").ToString)
                For Each templ As MelreTor.ViewModels.Template.TemplateGetInfoViewModel In templs
                    ConvertDatePropertiesFromUTCToLocal(templ)
                Next

            End If

        End Using

        Return templs

    End Function

    ''' <summary>
    ''' Lists summary info of the user's archived polling data, converted to local time; Nothing on
    ''' failure.
    ''' </summary>
    Public Function GetArchivedPollsInfoByUserId() As List(Of PollingDataGetInfoViewModel)

        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim pds As List(Of PollingDataGetInfoViewModel) = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/polling/data/archived/list/info").Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                pds = JsonConvert.DeserializeObject(Of List(Of PollingDataGetInfoViewModel))(APIResponse("data").ToString)
                For Each res As MelreTor.ViewModels.Polling.PollingDataGetInfoViewModel In pds
                    ConvertDatePropertiesFromUTCToLocal(res)
                Next
            End If
        End Using
        Return pds
    End Function


    ''' <summary>
    ''' Archives the specified template.
    ''' </summary>
    Public Function ArchiveTemplateSession(ByVal templateId As Integer) As Boolean
        Dim ret As Boolean = False
        Dim APIResponse As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)
            ' The id is sent as a JSON string, so template 42 puts "42", quotes included, in the
            ' request body.
            Dim response As HttpResponseMessage = client.PutAsJsonAsync("api/template/archive", templateId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                ret = True
            End If

        End Using

        Return ret
    End Function


    ''' <summary>
    ''' Archives the specified polling session.
    ''' </summary>
    Public Function ArchivePollingSession(ByVal sessionId As Integer) As Boolean
        Dim ret As Boolean = False
        Dim APIResponse As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)
            ' Same string-body convention as template archiving, for polling data ids.
            Dim response As HttpResponseMessage = client.PutAsJsonAsync("api/polling/data/archive", sessionId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                ret = True
            End If
        End Using

        Return ret
    End Function

    ''' <summary>
    ''' Returns the polling session back to unarchived state
    ''' </summary>
    Public Function RestorePollingSession(ByVal sessionId As Integer) As Boolean
        Dim ret As Boolean = False
        Dim APIResponse As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)
            ' Unarchiving uses the same string-body convention as archiving.
            Dim response As HttpResponseMessage = client.PutAsJsonAsync("api/polling/data/unarchive", sessionId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                ret = True
            End If
        End Using

        Return ret
    End Function

    ''' <summary>
    ''' Returns the template session back to unarchived state
    ''' </summary>
    Public Function RestoreTemplateSession(ByVal templateId As Integer) As Boolean
        Dim ret As Boolean = False
        Dim APIResponse As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            ' Template ids are likewise sent as JSON strings.
            Dim response As HttpResponseMessage = client.PutAsJsonAsync("api/template/unarchive", templateId.ToString()).Result

            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(APIResponse) Then
                ret = True
            End If
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Lists summary info of the user's active polling data, converted to local time; Nothing on
    ''' failure.
    ''' </summary>
    Public Function GetPollsInfoByUserId() As List(Of PollingDataGetInfoViewModel)

        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim pds As List(Of PollingDataGetInfoViewModel) = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            Dim response As HttpResponseMessage = client.GetAsync("api/polling/data/list/info").Result

            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(APIResponse) Then
                pds = JsonConvert.DeserializeObject(Of List(Of PollingDataGetInfoViewModel))(APIResponse("data").ToString)
                For Each res As MelreTor.ViewModels.Polling.PollingDataGetInfoViewModel In pds
                    ConvertDatePropertiesFromUTCToLocal(res)
                Next
            End If

        End Using
        Return pds
    End Function

    ''' <summary>
    ''' Lists the user's deleted polling data as full view models, with top-level dates converted;
    ''' Nothing on failure.
    ''' </summary>
    Public Function GetDeletedPollsByUserId() As List(Of PollingDataGetViewModel)

        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim pds As List(Of PollingDataGetViewModel) = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            Dim response As HttpResponseMessage = client.GetAsync("api/polling/data/deleted/list").Result

            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(APIResponse) Then
                pds = JsonConvert.DeserializeObject(Of List(Of PollingDataGetViewModel))(APIResponse("data").ToString)
                For Each res As MelreTor.ViewModels.Polling.PollingDataGetViewModel In pds
                    ConvertDatePropertiesFromUTCToLocal(res)
                Next
            End If

        End Using
        Return pds
    End Function

    ''' <summary>
    ''' Logs in with access key and password. Without two-factor it fetches the token, stores the
    ''' login, then loads the subscription to set the time zone and returns the credential model.
    ''' With two-factor it raises TwoFactorEnabled and throws, leaving the second step to
    ''' Verify2FACode. A rejected login throws the server's message. It returns Nothing only when
    ''' login succeeded but no subscription was found.
    ''' </summary>
    Public Function AuthenticateSessionAdminUsingAccessKey(ByVal TargetAccessKey As String, ByVal TargetPassword As String) As CredentialModel

        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim _CredentialModel As CredentialModel = Nothing

        Dim responseModelLocal As New LoginResponseViewModel
        Dim APIErrorMessage As String = String.Empty

        If _IsAutoProxy Then
            _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "auto proxy enabled")
        Else
            _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "auto proxy disabled")
        End If


        ' Clearing first makes the check after the request reflect this attempt only and leaves
        ' the client logged out if the attempt fails.
        _ActiveUserLoginData = Nothing


        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "client object instantiated")
            ' The credentials are kept for later calls before the server has accepted them.
            _ActiveUserCreds = New MelreTor.ViewModels.Authentication.LoginViewModel
            _ActiveUserCreds.AccessKey = TargetAccessKey
            _ActiveUserCreds.Password = TargetPassword
            _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "client API base address: " & _ApiBaseUri)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            ' No bearer token is possible yet, so only the user-agent header is added.
            client.DefaultRequestHeaders.Add("M-USERAGENT", "Desktop")
            _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "client headers added ")
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/authentication/authenticate", _ActiveUserCreds).Result
            _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "post json async")
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "deserialized response")

            If IsValidResponse(APIResponse) Then
                _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "Is valid response")


                Dim setCookies As System.Net.Http.Headers.HttpResponseHeaders
                setCookies = response.Headers
                Dim indexEnd As Integer
                Dim indexStart As Integer

                ' The response's Set-Cookie header values are searched, and the last value naming
                ' the two-factor user cookie is kept; when no such cookie exists, the Substring
                ' steps below throw.
                Dim result = setCookies.SingleOrDefault(Function(x) x.Key = "Set-Cookie")
                _TwoFactorAuthToken = result.Value.Where(Function(x) x.Contains("Identity.TwoFactorUserId")).LastOrDefault()
                ' Start of the cookie value, just after the first "="; for
                ' "Identity.TwoFactorUserId=abc123; path=/" that is index 25.
                indexStart = _TwoFactorAuthToken.IndexOf("=") + 1 ' Set the position index of the character
                ' Length of the value up to the first ";": 31 - 1 - 25 + 1 = 6 in the example
                ' above.
                indexEnd = _TwoFactorAuthToken.IndexOf(";") - 1 - indexStart + 1 ' Length of the substring
                ' Keeps only the cookie value, "abc123" in the example.
                _TwoFactorAuthToken = _TwoFactorAuthToken.Substring(indexStart, indexEnd)


                ' The data entry is a JSON object here, indexed by key and converted with CBool.
                Dim data = APIResponse("data")
                responseModelLocal.TwoFactorEnabled = CBool(data("twoFactorEnabled"))
                responseModelLocal.TwoFactorSetup = CBool(data("twoFactorSetup"))
                ' Accounts without two-factor get their token straight away on the same client.
                If (Not responseModelLocal.TwoFactorEnabled) Then
                    Dim twoFactorResponse As HttpResponseMessage = client.GetAsync("api/authentication/token").Result
                    _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "Called Get Async")
                    Dim APITwoFactorResponse As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(twoFactorResponse.Content.ReadAsStringAsync().Result)
                    _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "deserialized response")
                    ' The token request must both pass IsValidResponse and carry the message
                    ' "Success" before the login data is stored.
                    If IsValidResponse(APITwoFactorResponse) AndAlso APITwoFactorResponse("message").Equals("Success") Then
                        _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "Is valid response")

                        ' From here on SetDefaultHeaders adds this token, and user-scoped calls
                        ' can read UserId.
                        _ActiveUserLoginData = JsonConvert.DeserializeObject(Of LoginAPIResponseModel)(APITwoFactorResponse("data").ToString)
                        _Loger.LogInformation("AuthenticateSessionAdminUsingAccessKey", "active user token: " & If(String.IsNullOrEmpty(_ActiveUserLoginData.Token), "missing", "present"))
                        _Loger.LogInformation("AuthenticateSessionAdminUsingAccessKey", "active user user id: " & _ActiveUserLoginData.UserId)


                    Else
                        ' The server message becomes the exception text; for the two
                        ' password-policy messages a reset link marked with #link# is appended for
                        ' the caller to display.
                        APIErrorMessage = CStr(APITwoFactorResponse("message"))
                        If APIErrorMessage.Equals("Per your account security policy, your password expired. Please choose a new one.") Or APIErrorMessage.Equals("The company password policy requires you to change your password upon first login.") Then
                            APIErrorMessage = APIErrorMessage & Environment.NewLine & "Change your password at: #link#https://www.voting-portal.example/resetpassword"
                        End If
                        Throw New Exception(APIErrorMessage)

                    End If
                Else
                    ' The token response on this path is not read; the event lets the UI prompt
                    ' for a code, and the exception stops the caller's normal login flow.
                    Dim twoFactorResponse As HttpResponseMessage = client.GetAsync("api/authentication/token").Result
                    RaiseEvent TwoFactorEnabled(responseModelLocal)
                    _Loger.LogInformation("AuthenticateSessionAdminUsingAccessKey", "Two Factor Authentication Required.")
                    Throw New Exception("Two Factor Authentication Required.")
                End If

            Else
                ' The rejection message is kept and thrown after the client is disposed.
                APIErrorMessage = CStr(APIResponse("message"))
            End If
        End Using

        ' Login data set means the no-two-factor path succeeded.
        If _ActiveUserLoginData IsNot Nothing Then
            _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "Get subscription details")

            ' Requires the login data just stored, because the route uses its user id.
            Dim subDets As MelreTor.ViewModels.Subscription.SubscriptionGetViewModel = GetSubscriptionDetailsByUserId()

            _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "Get subscription details returned")

            If subDets IsNot Nothing Then
                _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "Subscription Details are Not nothing")

                ' Setting the time zone here, before any template or polling call, is what makes
                ' later date conversions use the subscription's zone.
                _CurrentSubscriptionsTimeZone = subDets.Timezone

                _CredentialModel = CType(PopulateCredientialsData(subDets, TargetAccessKey), CredentialModel)

                _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "credential data initialized")

            Else
                ' A login without subscription details returns Nothing rather than throwing.
                _Loger.LogInformation("AuthenticateSessionAdminUsingAccessKey", "subscription details are nothing")
            End If

        Else
            ' Reached when the server rejected the credentials; the stored message is rethrown
            ' below.
            _Loger.LogInformation("AuthenticateSessionAdminUsingAccessKey", "Unable to authenticate. No subscription found matching specified access key.")

            ' The generic invalid-credentials message is replaced by a friendlier one containing a
            ' password-reset link marker.
            If APIErrorMessage.Equals("Invalid credentials.") Then
                APIErrorMessage = "Unable to authenticate. Please double-check your spelling, or reset your password at: #link#https://www.voting-portal.example/resetpassword"
            End If

            Throw New Exception(APIErrorMessage)

        End If

        Return _CredentialModel

    End Function

    ''' <summary>
    ''' Builds a desktop subscription model from the server's subscription details, with one session
    ''' admin and one web app identifier when those lists start empty. Returns Nothing when the
    ''' details cannot be fetched.
    ''' </summary>
    Public Function GetSubscription(ByRef subscriptionKey As String) As SubscriptionModel
        Dim subDets As MelreTor.ViewModels.Subscription.SubscriptionGetViewModel = GetSubscriptionDetailsByUserId()
        Dim ret As SubscriptionModel = Nothing

        If subDets IsNot Nothing Then

            ret = New SubscriptionModel

            With ret

                ' No access key is copied into this model.
                .AccessKey = ""
                ' Options are packed into one pipe-separated string; 500 participants, push on and
                ' 10 answers give
                ' "MaxParticipants=500|PushContentToParticipants=True|MaxAnswersPerSlide=10".
                .AdHocOptions = String.Format("MaxParticipants={0}|PushContentToParticipants={1}|MaxAnswersPerSlide={2}", subDets.MaximumParticipants, subDets.PushContentToParticipants.ToString, subDets.MaxAnswersPerSlide)
                .ExpirationDate = subDets.ExpirationDate
                .IsUserEditable = True
                .IsVerified = subDets.IsVerified
                ' Limited to a single session admin.
                .MaxSessionAdmins = 1
                .MaxWebParticipants = subDets.MaximumParticipants
                .Password = _ActiveUserCreds.Password
                .PendingAdditionalMaxSessions = 0
                .PendingAdditionalMaxWebParticipants = 0
                .PendingAdditionalYears = 0
                .PrimaryEmail = subDets.PrimaryEmail
                .SubscriptionKey = subDets.SubscriptionKey

                ' A session admin is added only when the list is empty, using the subscription
                ' email and the stored login password.
                If ret.SessionAdmins.Count = 0 Then
                    Dim sessionAdmin As SessionAdminModel = New SessionAdminModel
                    sessionAdmin.Email = ret.PrimaryEmail
                    sessionAdmin.IsVerified = True
                    sessionAdmin.Password = _ActiveUserCreds.Password
                    ' The admin key comes from GenerateNewKey, six digits derived from the current
                    ' day and millisecond.
                    sessionAdmin.SessionAdminKey = GenerateNewKey()
                    ret.SessionAdmins.Add(sessionAdmin)
                End If

                If ret.WebAppIdentifiers.Count = 0 Then
                    Dim webAppIdentifier As WebAppIdentifierModel = New WebAppIdentifierModel
                    webAppIdentifier.WebAppID = subDets.WebAppIdentifier
                    ' The display name is derived from the identifier by the model's own
                    ' conversion method.
                    webAppIdentifier.WebAppIDName = webAppIdentifier.WebAppIDEnumerationToString(webAppIdentifier.WebAppID)
                    ret.WebAppIdentifiers.Add(webAppIdentifier)
                End If

            End With

        End If
        ' Dates are converted only on the subscription's top-level properties; a Nothing result is
        ' ignored by the converter.
        ConvertDatePropertiesFromUTCToLocal(ret)
        Return ret

    End Function

    ''' <summary>
    ''' Returns the ids of the user's templates as strings, or an empty list when the template list
    ''' cannot be fetched.
    ''' </summary>
    Public Function GetTemplateSessionKeys() As List(Of String)

        Dim ret As List(Of String) = New List(Of String)
        Dim temps As List(Of TemplateGetViewModel) = GetTemplatesByUserId()

        If temps IsNot Nothing Then

            For Each temp In temps
                ' Each TemplateId is converted to String as it is added.
                ret.Add(temp.TemplateId)
            Next

        End If

        Return ret

    End Function

    ''' <summary>
    ''' Returns 1 when the slide fetched by the given value is a must-vote slide and 0 otherwise;
    ''' any exception, including a failed request, also returns 0.
    ''' </summary>
    Private Function IsQuestionSlide(ByVal slideOrdinal As Integer) As Integer

        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim templSlide As SlideGetViewModel = Nothing
        Dim retVal As Integer = 0
        Try
            Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

                client.BaseAddress = New Uri(_ApiBaseUri)
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

                SetDefaultHeaders(client)

                ' The argument is used as the slide id in the route exactly as passed.
                Dim response As HttpResponseMessage = client.GetAsync("api/template/slide/details/" & slideOrdinal.ToString()).Result

                APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

                If IsValidResponse(APIResponse) Then
                    templSlide = JsonConvert.DeserializeObject(Of SlideGetViewModel)(APIResponse("data").ToString)
                Else
                    _Loger.LogInformation("IsQuestionSlide", "unable to get slide: API-message: " & APIResponse("error"))
                End If

                If templSlide IsNot Nothing Then
                    ' Must-vote is the only flag that decides the result.
                    If templSlide.IsMustVote Then retVal = 1
                Else
                    _Loger.LogInformation("IsQuestionSlide", "template view model is nothing: " & APIResponse("error"))
                End If


            End Using
        Catch ex As Exception
        End Try

        Return retVal

    End Function

    ''' <summary>
    ''' Sends updated template settings and returns True on a valid envelope; on failure the "error"
    ''' entry is logged. templateSettings must not be Nothing because its TemplateId is read for the
    ''' log first.
    ''' </summary>
    Public Function UpdateTemplateSettings(ByVal templateSettings As TemplateSettingUpdateViewModel) As Boolean
        _Loger.LogInformation("UpdateTemplateSettings", "started against: " & templateSettings.TemplateId.ToString())
        Dim ret As Boolean = False
        Dim APIResponse As Dictionary(Of String, Object) = Nothing


        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            ' Settings are sent as they are; no date conversion happens before this update.
            Dim response As HttpResponseMessage = client.PutAsJsonAsync("api/template/settings/update", templateSettings).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                ret = True
            Else
                _Loger.LogInformation("UpdateTemplateSettings", "No valid response... Message: " & APIResponse("error").ToString)
            End If
            _Loger.LogInformation("UpdateTemplateSettings", "end")
        End Using
        _Loger.LogInformation("UpdateTemplateSettings", "end")
        Return ret
    End Function

    ''' <summary>
    ''' Fetches a template's settings and converts them to the desktop TemplateSettings type with
    ''' dates in local time. A successful call without data falls back to server defaults; a failed
    ''' call returns Nothing.
    ''' </summary>
    Public Function GetTemplateSettings(ByVal templateId As Integer) As TemplateSettings
        Dim converter As New TemplateSettingsConverter
        _Loger.LogInformation("GetTemplateSettings", "started against: " & templateId.ToString())
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim settings As TemplateSettingGetViewModel = Nothing
        Dim ret As TemplateSettings = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/template/settings/" & templateId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                settings = JsonConvert.DeserializeObject(Of TemplateSettingGetViewModel)(APIResponse("data").ToString)
                ' Empty data costs a second request for the default settings.
                If settings Is Nothing Then
                    settings = GetDefaultTemplateSettings()
                End If
            Else
                _Loger.LogInformation("GetTemplateSettings", "unable to get templates settings: API-message: " & APIResponse("error"))
            End If

            If settings IsNot Nothing Then
                ret = converter.ConvertApiViewModelsTemplateSettings(settings)
            Else
                _Loger.LogInformation("GetTemplateSettings", "template settings view model is nothing: " & APIResponse("error"))
            End If
        End Using

        ' Conversion runs on the converted object; a Nothing result is ignored.
        ConvertDatePropertiesFromUTCToLocal(ret)
        _Loger.LogInformation("GetTemplateSettings", "end")
        Return ret
    End Function

    ''' <summary>
    ''' Subscription-level counterpart of GetTemplateSettings, keyed by the logged-in user's id,
    ''' with the same default fallback and Nothing on failure; its log entries use the
    ''' GetTemplateSettings label.
    ''' </summary>
    Public Function GetSubscriptionTemplateSettings() As TemplateSettings
        Dim converter As New TemplateSettingsConverter
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim settings As TemplateSettingGetViewModel = Nothing
        Dim ret As TemplateSettings = Nothing
        Dim userId As String = _ActiveUserLoginData.UserId
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/subscription/template/settings/" & userId).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                settings = JsonConvert.DeserializeObject(Of TemplateSettingGetViewModel)(APIResponse("data").ToString)
                If settings Is Nothing Then
                    settings = GetDefaultTemplateSettings()
                End If
            Else
                _Loger.LogInformation("GetTemplateSettings", "unable to get templates settings: API-message: " & APIResponse("error"))
            End If

            If settings IsNot Nothing Then
                ret = converter.ConvertApiViewModelsTemplateSettings(settings)
            Else
                _Loger.LogInformation("GetTemplateSettings", "template settings view model is nothing: " & APIResponse("error"))
            End If
        End Using

        ConvertDatePropertiesFromUTCToLocal(ret)
        _Loger.LogInformation("GetTemplateSettings", "end")
        Return ret

    End Function

    ''' <summary>
    ''' Fetches full template details and converts them into a template session ready for editing;
    ''' returns Nothing when the request fails or the data is empty.
    ''' </summary>
    Public Function GetTemplateSession(ByRef templateId As Integer) As PollModels.Session
        _Loger.LogInformation("GetTemplateSession", "started against: " & templateId.ToString())
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim templ As TemplateViewModel = Nothing
        Dim ret As PollModels.Session = Nothing

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            Dim response As HttpResponseMessage = client.GetAsync("api/template/details/" & templateId.ToString()).Result

            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(APIResponse) Then
                templ = JsonConvert.DeserializeObject(Of TemplateViewModel)(APIResponse("data").ToString)
            Else
                _Loger.LogInformation("GetTemplateSession", "unable to get templates: API-message: " & APIResponse("error"))

            End If

            If templ IsNot Nothing Then
                ' ToPollModelSession may make further requests for default settings when the
                ' template has none.
                ret = ToPollModelSession(templ)
            Else
                _Loger.LogInformation("GetTemplateSession", "template view model is nothing: " & APIResponse("error"))

            End If

        End Using

        _Loger.LogInformation("GetTemplateSession", "end")
        Return ret


    End Function

    ''' <summary>
    ''' Fetches polling data details and returns a dictionary with "session" (the summary session)
    ''' and "polledSlidesDetail" (the polled slides with local dates). When the request fails, the
    ''' dictionary is empty, so callers should test for the keys.
    ''' </summary>
    Public Function GetPollSession(ByRef sessionId As Integer) As Dictionary(Of String, Object)
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim pollingData As PollingDataDetailsViewModel = Nothing
        Dim pollingDetailSession As New Dictionary(Of String, Object)

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            Dim response As HttpResponseMessage = client.GetAsync("api/polling/data/details/" & sessionId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(APIResponse) Then
                pollingData = JsonConvert.DeserializeObject(Of PollingDataDetailsViewModel)(APIResponse("data").ToString)
            End If

            If pollingData IsNot Nothing Then
                ' The session is built first; its conversion handles only top-level dates, so the
                ' slides and responses returned alongside are converted in the loop below.
                pollingDetailSession.Add("session", ToPollModelSession(pollingData))

                For Each pollSlide In pollingData.PolledSlides
                    ConvertDatePropertiesFromUTCToLocal(pollSlide)
                    For Each participantResponse In pollSlide.ParticipantsResponse
                        ConvertDatePropertiesFromUTCToLocal(participantResponse)
                    Next
                Next
                ' The same slide objects are returned raw, now holding local dates.
                pollingDetailSession.Add("polledSlidesDetail", pollingData.PolledSlides)
            End If

        End Using

        Return pollingDetailSession

    End Function

    ''' <summary>
    ''' Uploads a PowerPoint file through the tus resumable protocol and then asks the web app to
    ''' process it into templates, returning the strings it sends back. oldFileURL carries the
    ''' upload URL between attempts: empty creates a new upload and stores its URL, non-empty
    ''' resumes it. Failures raise FileUploadFailed and return Nothing.
    ''' </summary>
    Public Function UploadPPTX(ByVal fileAbsolutePath As String, ByVal sessionName As String, ByRef oldFileURL As String) As List(Of String)
        Dim result As String = String.Empty
        Dim lst As List(Of String) = Nothing

        Dim splitFileLocationStrings() As String = Nothing
        Dim fileId As String = String.Empty

        Try

            ' TusClient performs the create and upload steps against the files endpoint.
            Dim client As New TusClient.TusClient()
            Dim uploadingHandler = Sub(bytesTransferred As Integer, bytesTotal As Integer)
                                       ' A zero total is skipped so no percentage is computed from
                                       ' it.
                                       If bytesTotal = 0 Then
                                       Else
                                           RaiseEvent UploadingPptx(CLng(bytesTransferred / bytesTotal * 100))
                                       End If
                                   End Sub
            RemoveHandler client.Uploading, uploadingHandler
            AddHandler client.Uploading, uploadingHandler
            ' Upload endpoint under the API base URI; the trailing slash is part of the route.
            Dim server = _ApiBaseUri & "/files/"
            Dim uploadFileInfo = My.Computer.FileSystem.GetFileInfo(fileAbsolutePath)
            ' Storing the new URL in the ByRef argument lets a caller retry with it and resume the
            ' same upload rather than start again.
            If String.IsNullOrEmpty(oldFileURL) Then
                result = client.Create(server, uploadFileInfo, Nothing)
                oldFileURL = result
            Else
                result = oldFileURL

            End If
            ' Sends the file content to the upload URL; progress reaches the handler above.
            client.Upload(result, uploadFileInfo)

        Catch ex As Exception
            splitFileLocationStrings = result.Split(New Char() {"/"c})

            If (splitFileLocationStrings.Count > 0) Then
                fileId = splitFileLocationStrings(splitFileLocationStrings.Count - 1)
            End If
            ' The URL is reported so the caller can keep it for a resumed attempt.
            RaiseEvent FileUploadFailed(result)
            Return Nothing

        End Try


        splitFileLocationStrings = result.Split(New Char() {"/"c})

        If (splitFileLocationStrings.Count > 0) Then
            fileId = splitFileLocationStrings(splitFileLocationStrings.Count - 1)
            _Loger.LogInformation("UploadPPTX", "FileId: " & fileId)

            Dim processTemplateViewModelObj As ProcessTemplateViewModel = New ProcessTemplateViewModel
            Dim processTemplateMetadata As List(Of UploadTemplateMetadataViewModel) = New List(Of UploadTemplateMetadataViewModel)
            Dim processTemplateMetadataObj As UploadTemplateMetadataViewModel = New UploadTemplateMetadataViewModel
            processTemplateMetadataObj.FileId = fileId
            processTemplateMetadataObj.SessionName = sessionName
            processTemplateMetadata.Add(processTemplateMetadataObj)
            ' This request carries the access key and password in its body instead of a bearer
            ' token.
            processTemplateViewModelObj.AccessKey = _ActiveUserCreds.AccessKey
            processTemplateViewModelObj.Metadata = processTemplateMetadata
            processTemplateViewModelObj.Password = _ActiveUserCreds.Password
            processTemplateViewModelObj.ReturnJSON = True
            Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
                ' A fifteen-minute timeout allows for slow server-side processing of large
                ' presentations.
                client.Timeout = New TimeSpan(0, 15, 0)
                ' Processing runs on the web app, not the API, so a separate base URI is used.
                client.BaseAddress = New Uri(_WebAppBaseUri)
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                Dim response As HttpResponseMessage = client.PostAsJsonAsync("MySubscription/ProcessTemplateByFileIds", processTemplateViewModelObj).Result
                ' The web app replies with a plain JSON string list, not the usual envelope, so
                ' IsValidResponse is not used.
                lst = JsonConvert.DeserializeObject(Of List(Of String))(response.Content.ReadAsStringAsync().Result)


            End Using
        End If


        Return lst
    End Function

    ''' <summary>
    ''' Uploads a template as JSON in a multipart form after moving its top-level dates to UTC, and
    ''' returns the integer from the envelope's data, or 0 when the upload fails.
    ''' </summary>
    Public Function UploadTemplate(ByRef tvm As MelreTor.ViewModels.Template.TemplateUploadViewModel) As Integer
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        ' Integer Nothing is 0, which is returned when the upload fails.
        Dim ret As Integer = Nothing

        ' The user id is written into the caller's view model, and the date conversion below
        ' changes the caller's object as well.
        tvm.UserId = _ActiveUserLoginData.UserId
        ConvertDatePropertiesToUTCFromLocal(tvm)

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            ' One-hour timeout for large templates.
            client.Timeout = TimeSpan.FromMinutes(60)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)

            Using content As MultipartFormDataContent = New MultipartFormDataContent()
                ' The server reads the template from a form part named "tvm".
                content.Add(New StringContent(JsonConvert.SerializeObject(tvm)), "tvm")
                Dim response As HttpResponseMessage = client.PostAsync("api/template/upload", content).Result
                APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

                If IsValidResponse(APIResponse) Then
                    ' track which sessions have succeeded uploading
                    ret = APIResponse("data")
                Else
                    ' Failure details come from the envelope's "message" entry.
                    _Loger.LogInformation("UploadTemplate", "Unable to upload template... Message: " & APIResponse("message").ToString)
                End If
                _Loger.LogInformation("UploadPollingData", "end")
            End Using
        End Using

        Return ret
    End Function

    ''' <summary>
    ''' Asks whether a global list metadata column is fit for offline use and returns the raw
    ''' envelope for the caller to interpret.
    ''' </summary>
    Public Function OfflineSupportValidate(ByVal _GlobalListMetaDataId As String) As Dictionary(Of String, Object)
        Dim APIResponse As New Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.Timeout = TimeSpan.FromMinutes(60)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/participant/management/verify-offline-support-column/" & _GlobalListMetaDataId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
        End Using
        Return APIResponse
    End Function

    ''' <summary>
    ''' Returns the global list's identifying column names, or Nothing when the envelope is invalid.
    ''' </summary>
    Public Function GetIdentifyingColumns() As List(Of String)
        Dim APIResponse As New Dictionary(Of String, Object)
        Dim columnList As List(Of String) = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.Timeout = TimeSpan.FromMinutes(60)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            ' The POST carries an empty JSON string as its body.
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/participant/management/globalList/identifyingColumn/", "").Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                columnList = JsonConvert.DeserializeObject(Of List(Of String))(APIResponse("data").ToString)
            End If
        End Using
        Return columnList
    End Function

    ''' <summary>
    ''' Looks up a tag by name within a subscription and returns the raw envelope; the name is
    ''' placed into the route exactly as given.
    ''' </summary>
    Public Function GetTagByName(ByVal name As String, ByVal templateId As Integer, ByVal subscriptionId As Integer) As Dictionary(Of String, Object)
        Dim APIResponse As New Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.Timeout = TimeSpan.FromMinutes(60)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/tag/by/name/" & name & "/" & subscriptionId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
        End Using
        Return APIResponse
    End Function

    ''' <summary>
    ''' Creates a tag and returns the raw envelope, so the caller decides success and reads the new
    ''' tag from it.
    ''' </summary>
    Public Function AddTag(ByVal atvm As CloudVoteAPIViewModels.ViewModels.Template.TagAddViewModel) As Dictionary(Of String, Object)
        Dim APIResponse As Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.Timeout = TimeSpan.FromMinutes(60)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/tag/create", atvm).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
        End Using
        Return APIResponse
    End Function

    ''' <summary>
    ''' Links a tag to a template and returns the raw envelope.
    ''' </summary>
    Public Function AddTemplateTag(ByVal attvm As CloudVoteAPIViewModels.ViewModels.Template.AddTemplateTagViewModel) As Dictionary(Of String, Object)
        Dim APIResponse As Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.Timeout = TimeSpan.FromMinutes(60)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/template/tag/create", attvm).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
        End Using
        Return APIResponse
    End Function

    ''' <summary>
    ''' Uploads a completed polling run, tags included, and returns the new id from the envelope, or
    ''' 0 on failure.
    ''' </summary>
    Public Function UploadPollingData(ByRef pollingData As MelreTor.ViewModels.Polling.PolledDataViewModel) As Integer
        Dim APIResponse As Dictionary(Of String, Object)
        Dim ret As Integer = Nothing

        _Loger.LogInformation("UploadPollingData", "started")
        ' Converts the caller's polling data tree to UTC in place before it is serialized; the
        ' caller's object stays in UTC afterwards.
        ConvertPollDataObjToUTCFromLocal(pollingData)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.Timeout = TimeSpan.FromMinutes(60)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/polling/data/upload-with-tags", pollingData).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            ' On success TryParse leaves ret at 0 when data is not an integer; on failure the
            ' "error" entry is logged.
            If IsValidResponse(APIResponse) Then
                ' track which sessions have succeeded uploading
                Integer.TryParse(APIResponse("data"), ret)

            Else
                _Loger.LogInformation("UploadPollingData", "No valid response... Message: " & APIResponse("error").ToString)
            End If
            _Loger.LogInformation("UploadPollingData", "end")
        End Using


        Return ret

    End Function

    ''' <summary>
    ''' Adds metadata for a polled template; returns True on a valid envelope and False otherwise,
    ''' since Nothing converts to False for a Boolean.
    ''' </summary>
    Public Function AddPolledTemplateMetaData(metadata As List(Of MelreTor.ViewModels.Polling.AddPolledTemplateMetaDataViewModel)) As Boolean
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/polling/metadata/add", metadata).Result
            Dim responseString As String = response.Content.ReadAsStringAsync().Result
            Dim APIResponse As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseString)
            If IsValidResponse(APIResponse) Then
                Return True
            Else
                _Loger.LogInformation("AddPolledTemplateMetaData", "No valid response... Message: " & APIResponse("message").ToString)
            End If
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the participant polling token of the open polling behind a join access key, or an
    ''' empty string when none is found.
    ''' </summary>
    Public Function GetJoinPollingToken(ByVal joinAccessKey As String) As String
        Dim result As String = String.Empty
        Dim APIResponse As Dictionary(Of String, Object)
        Dim token As MelreTor.ViewModels.PollingHub.ParticipantPollingViewModel
        APIResponse = GetOpenPollingDetailsByAccessKey(joinAccessKey)
        If IsValidResponse(APIResponse) Then
            token = JsonConvert.DeserializeObject(Of MelreTor.ViewModels.PollingHub.ParticipantPollingViewModel)(APIResponse("data").ToString)
            result = token.PollingToken
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the id of the open polling behind a join access key, or 0 (Integer Nothing) when
    ''' none is found; StartPolling uses it to recover an open polling.
    ''' </summary>
    Public Function GetPollingDataId(ByVal joinAccessKey As String) As Integer
        Dim APIResponse As Dictionary(Of String, Object)
        Dim token As MelreTor.ViewModels.PollingHub.ParticipantPollingViewModel
        APIResponse = GetOpenPollingDetailsByAccessKey(joinAccessKey)
        If IsValidResponse(APIResponse) Then
            token = JsonConvert.DeserializeObject(Of MelreTor.ViewModels.PollingHub.ParticipantPollingViewModel)(APIResponse("data").ToString)
            Return token.PollingDataId
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Registers a polling participant using the polling token as bearer instead of the user's
    ''' token, and returns the new participant id, or 0 on failure.
    ''' </summary>
    Public Function SavePollingParticipant(ByVal pollingParticipantMod As PollingParticipantAddViewModel, ByVal pollingToken As String) As Integer
        Dim APIResponse As Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            client.DefaultRequestHeaders.Add("Authorization", "Bearer " & pollingToken)
            client.DefaultRequestHeaders.Add("M-USERAGENT", "Desktop")
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/polling/participant/save", pollingParticipantMod).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                ' The data entry holds a number; its text, e.g. "17", is deserialized to 17.
                Return JsonConvert.DeserializeObject(Of Integer)(APIResponse("data").ToString)
            End If
        End Using

        Return 0
    End Function

    ''' <summary>
    ''' Saves one participant response with the user's token and returns the id from the data entry,
    ''' or 0 on failure.
    ''' </summary>
    Public Function SaveParticipantResponse(ByVal participantResponse As ParticipantResponseAddViewModel) As Integer
        Dim APIResponse As Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/polling/participant/response/save", participantResponse).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                Return JsonConvert.DeserializeObject(Of Integer)(APIResponse("data").ToString)
            End If

        End Using

        Return 0
    End Function

    ''' <summary>
    ''' Returns raw polling data details without any date conversion, unlike GetPollSession; Nothing
    ''' on failure.
    ''' </summary>
    Public Function GetPollingDataDetails(ByVal pollingId As Integer) As PollingDataDetailsViewModel
        Dim APIResponse As Dictionary(Of String, Object)
        Dim ret As PollingDataDetailsViewModel = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/polling/data/details/" & pollingId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                ret = JsonConvert.DeserializeObject(Of PollingDataDetailsViewModel)(APIResponse("data").ToString)
            End If
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Deletes polling data and returns True only when the server reports success; the envelope is
    ''' checked after the client is disposed.
    ''' </summary>
    Public Function DeletePollingData(ByVal pollingDataId As Integer) As Boolean
        Dim ret As Boolean = False
        Dim APIResponse As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.DeleteAsync("api/polling/data/delete/" & pollingDataId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

        End Using
        If IsValidResponse(APIResponse) Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Returns ids of templates in a subscription changed since lastSyncDate, or an empty list on
    ''' failure.
    ''' </summary>
    Public Function GetModifiedTemplatesIds(subscriptionId As Integer, lastSyncDate As Date) As List(Of Integer)
        Dim APIResponse As Dictionary(Of String, Object)
        Dim lst As New List(Of Integer)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            ' The date is moved to UTC and formatted with the current culture, and "/" becomes "-"
            ' so the date stays one path segment; a date printed as M/d/yyyy h:mm:ss goes out as
            ' M-d-yyyy h:mm:ss.
            Dim apiUrl As String = "api/template/last/sync/" & subscriptionId.ToString() & "/" & MelreTor.ViewModels.Helper.Utility.ConvertDateTimeFromLocalTimeZoneToUTC(lastSyncDate).ToString().Replace("/", "-")
            Dim response As HttpResponseMessage = client.GetAsync(apiUrl).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                lst = JsonConvert.DeserializeObject(Of List(Of Integer))(APIResponse("data").ToString)
            End If
        End Using
        Return lst
    End Function
    ''' <summary>
    ''' Looks up an open polling by join access key like GetOpenPollingDetailsByAccessKey, but with
    ''' the user's token and typed into the polling view model; Nothing when none is found.
    ''' </summary>
    Public Function VerifyPollingByAccessKey(ByVal joinAccessKey As String) As MelreTor.ViewModels.Polling.ParticipantPollingViewModel
        Dim APIResponse As Dictionary(Of String, Object)
        Dim token As MelreTor.ViewModels.Polling.ParticipantPollingViewModel = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/polling/open/details/by/accesskey/" & joinAccessKey).Result

            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(APIResponse) Then
                token = JsonConvert.DeserializeObject(Of MelreTor.ViewModels.Polling.ParticipantPollingViewModel)(APIResponse("data").ToString)

            End If
        End Using


        Return token
    End Function


    ''' <summary>
    ''' Asks the server whether it reports itself updated; any exception is logged and the result is
    ''' False.
    ''' </summary>
    Public Function IsServerUpdated() As Boolean
        Dim APIResponse As New Dictionary(Of String, Object)
        Dim serverUpdated As Boolean = False
        Try
            Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
                client.BaseAddress = New Uri(_ApiBaseUri)
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                SetDefaultHeaders(client)
                Dim response As HttpResponseMessage = client.GetAsync("api/values/latest").Result
                APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
                If IsValidResponse(APIResponse) Then
                    ' Only the isUpdated flag of the data entry is read.
                    serverUpdated = JsonConvert.DeserializeObject(Of ServerStatus)(APIResponse("data").ToString).isUpdated
                End If
            End Using
        Catch ex As Exception
            _Loger.LogException("IsServerUpdated", ex)
        End Try

        Return serverUpdated
    End Function
    ''' <summary>
    ''' Returns the system-generated tags, or Nothing on failure.
    ''' </summary>
    Public Function GetSystemGeneratedTags() As List(Of MelreTor.ViewModels.Tag.TagGetViewModel)
        Dim APIResponse As Dictionary(Of String, Object)
        Dim tags As List(Of MelreTor.ViewModels.Tag.TagGetViewModel) = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim getSystemGenerated As Boolean = True
            ' Boolean.ToString gives "True", so the route ends in "/True".
            Dim response As HttpResponseMessage = client.GetAsync("api/tag/list/" & getSystemGenerated.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                tags = JsonConvert.DeserializeObject(Of List(Of MelreTor.ViewModels.Tag.TagGetViewModel))(APIResponse("data").ToString)
            End If

        End Using
        Return tags
    End Function

    ''' <summary>
    ''' Returns the participant groups visible to the user, or Nothing on failure.
    ''' </summary>
    Public Function GetParticipantGroups() As List(Of DorravoCoreAPI.ViewModels.ParticipantList.GetParticipantListInfoViewModel)
        Dim APIResponse As Dictionary(Of String, Object)
        Dim participantGroups As List(Of DorravoCoreAPI.ViewModels.ParticipantList.GetParticipantListInfoViewModel) = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            Dim response As HttpResponseMessage = client.GetAsync("api/participant/management/participantGroups/list").Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                participantGroups = JsonConvert.DeserializeObject(Of List(Of DorravoCoreAPI.ViewModels.ParticipantList.GetParticipantListInfoViewModel))(APIResponse("data").ToString)
            End If
        End Using
        Return participantGroups
    End Function

    ''' <summary>
    ''' Returns the first page of moderators, up to 100 non-archived entries newest first; any
    ''' exception is logged and the result is Nothing.
    ''' </summary>
    Public Function GetModeratorList() As List(Of CloudVoteAPIViewModels.ViewModels.ModeratorList.GetModeratorListDataViewModel)

        Dim APIResponse As Dictionary(Of String, Object)
        Dim ModeratorList As List(Of CloudVoteAPIViewModels.ViewModels.ModeratorList.GetModeratorListDataViewModel) = Nothing

        ' Moderator list filter
        Dim ModeratorListFilter As CloudVoteAPIViewModels.ViewModels.ModeratorList.ModeratorsFilter = New CloudVoteAPIViewModels.ViewModels.ModeratorList.ModeratorsFilter With {
            .IsArchived = False,
            .OrderByColumn = "CreatedDate",
            .OrderByType = "desc",
            .PageSize = 100,
            .SearchKeyword = Nothing,
            .SkipRecords = 0,
            .TimeZone = Nothing
        }
        Try
            Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
                client.BaseAddress = New Uri(_ApiBaseUri)
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

                SetDefaultHeaders(client)

                ' Add the filter object to the body of the request
                Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/moderator/list", ModeratorListFilter).Result
                APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

                If IsValidResponse(APIResponse) Then
                    ModeratorList = JsonConvert.DeserializeObject(Of List(Of CloudVoteAPIViewModels.ViewModels.ModeratorList.GetModeratorListDataViewModel))(APIResponse("data").ToString)
                End If
            End Using
        Catch ex As Exception
            _Loger.LogException("GetModeratorList", ex)
        End Try

        Return ModeratorList

    End Function


    ''' <summary>
    ''' The parameter is untyped, so its ToString is resolved at run time; returns the group's
    ''' column names, or Nothing on failure.
    ''' </summary>
    Public Function GetParticipantGroupColumnsNames(participantListId) As List(Of String)
        Dim APIResponse As Dictionary(Of String, Object)
        Dim columnList As List(Of String) = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            Dim response As HttpResponseMessage = client.GetAsync("api/participant/management/participantGroup/columnNames/" & participantListId.ToString()).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                columnList = JsonConvert.DeserializeObject(Of List(Of String))(APIResponse("data").ToString)
            End If
        End Using
        Return columnList
    End Function

    ''' <summary>
    ''' Posts a moderator session invitation with the user's token.
    ''' </summary>
    Public Function SendModeratorInvitation(ByVal moderatorsSendInvitationViewModel As CloudVoteAPIViewModels.ViewModels.ModeratorList.ModeratorsSendInvitationViewModel)

        Dim APIResponse As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/moderator/send/session/invitation", moderatorsSendInvitationViewModel).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
        End Using

    End Function

    ''' <summary>
    ''' Returns metadata for the global participant list columns, or Nothing on failure.
    ''' </summary>
    Public Function GetGlobalListColumnInfo() As CloudVoteAPIViewModels.ViewModels.ParticipantList.GlobalListMetaDataGetViewModel
        Dim APIResponse As Dictionary(Of String, Object)
        Dim info As CloudVoteAPIViewModels.ViewModels.ParticipantList.GlobalListMetaDataGetViewModel = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            Dim response As HttpResponseMessage = client.GetAsync("api/participant/management/globaList/metaData").Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                info = JsonConvert.DeserializeObject(Of CloudVoteAPIViewModels.ViewModels.ParticipantList.GlobalListMetaDataGetViewModel)(APIResponse("data").ToString)
            End If
        End Using
        Return info
    End Function

    ''' <summary>
    ''' Sends updated global list column metadata through Post and reports whether the envelope was
    ''' valid.
    ''' </summary>
    Public Function UpdatGlobalListColumnData(updateModel As CloudVoteAPIViewModels.ViewModels.ParticipantList.GlobalListMetaDataUpdateViewModel) As Boolean
        Return IsValidResponse(Post("api/participant/management/globaList/metaData/update", updateModel))
    End Function

    ''' <summary>
    ''' Fetches one participant group by id; the Integer id is converted to text by Replace. Returns
    ''' Nothing on failure.
    ''' </summary>
    Public Function GetParticipantGroup(id As Integer) As DorravoCoreAPI.ViewModels.ParticipantList.GetParticipantListViewModel
        Dim APIResponse As Dictionary(Of String, Object)
        Dim participantGroup As DorravoCoreAPI.ViewModels.ParticipantList.GetParticipantListViewModel = Nothing
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            Dim url As String = "api/participant/management/participantGroup/{participantGroupId}".Replace("{participantGroupId}", id)
            Dim response As HttpResponseMessage = client.GetAsync(url).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                participantGroup = JsonConvert.DeserializeObject(Of DorravoCoreAPI.ViewModels.ParticipantList.GetParticipantListViewModel)(APIResponse("data").ToString)
            End If
        End Using
        Return participantGroup
    End Function

    ''' <summary>
    ''' Creates participants in the global list in one request, each input dictionary being one
    ''' participant's fields. Returns the generated participant ids in input order on success, or an
    ''' empty list otherwise.
    ''' </summary>
    Public Function CreateParticipantsInGlobalList(participants As List(Of Dictionary(Of String, String))) As List(Of String)
        Dim list As New List(Of String)
        Dim viewModelList As New List(Of List(Of DorravoCoreAPI.ViewModels.ParticipantManagement.ParticipantDataAddViewModel))
        For Each participant In participants
            Dim viewModel As New List(Of DorravoCoreAPI.ViewModels.ParticipantManagement.ParticipantDataAddViewModel)
            ' One new GUID per participant ties all of that participant's field rows together.
            Dim uid As String = System.Guid.NewGuid().ToString()
            For Each field In participant
                ' Each field becomes a row with weight 1.0; two participants with Name and Email
                ' give two lists of two rows.
                viewModel.Add(New DorravoCoreAPI.ViewModels.ParticipantManagement.ParticipantDataAddViewModel With {.Key = field.Key, .Value = field.Value, .WeightedResponse = 1.0, .ParticipantUniqueId = uid})
            Next
            viewModelList.Add(viewModel)
            list.Add(uid)
        Next

        Dim APIResponse As Dictionary(Of String, Object) = Post("api/participant/management/globalList/participant/range/create", viewModelList)

        If IsValidResponse(APIResponse) Then
            Return list
        End If
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Creates a participant group through Post and reports whether the envelope was valid.
    ''' </summary>
    Public Function CreateParticipantGroup(group As DorravoCoreAPI.ViewModels.ParticipantManagement.ParticipantGroupAddViewModel) As Boolean
        Return IsValidResponse(Post("api/participant/management/participantGroup/create", group))
    End Function

    ''' <summary>
    ''' Adds participants to a group through Post and reports whether the envelope was valid.
    ''' </summary>
    Public Function AddParticipantsToGroup(gpavm As DorravoCoreAPI.ViewModels.ParticipantManagement.GroupParticipantAddViewModel) As Boolean
        Return IsValidResponse(Post("api/participant/management/participantGroup/participant/add", gpavm))
    End Function

    ''' <summary>
    ''' Creates an ad hoc slide for the logged-in user and returns the slide the server sends back.
    ''' </summary>
    Public Function AdhocSlide(ByVal slide As MelreTor.ViewModels.Template.SlideViewModel) As MelreTor.ViewModels.Template.SlideGetViewModel
        ' Requires a completed login; the user id is written into the caller's slide.
        slide.UserId = _ActiveUserLoginData.UserId
        Dim APIResponse As Dictionary(Of String, Object) = Post("api/template/adhoc-slide", slide)
        ' The data entry is read without checking the envelope, so callers must expect an
        ' exception when the server returns no data.
        Return JsonConvert.DeserializeObject(Of MelreTor.ViewModels.Template.SlideGetViewModel)(APIResponse("data").ToString)

    End Function


    ''' <summary>
    ''' Post helper function that makes a restful post call
    ''' </summary>
    ''' <param name="requestUri">end point for the post</param>
    ''' <param name="requestBody">the object being sent</param>
    Private Function Post(ByVal requestUri As String, ByVal requestBody As Object) As Dictionary(Of String, Object)
        Dim APIResponse As Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            ' A ten-minute timeout covers large participant range uploads.
            client.Timeout = TimeSpan.FromMinutes(10)
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.PostAsJsonAsync(requestUri, requestBody).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
        End Using
        Return APIResponse
    End Function

    ''' <summary>
    ''' Returns the metadata rows of a participant group, or an empty list on failure.
    ''' </summary>
    Public Function GetParticipantGroupMetaData(id As Integer) As List(Of DorravoCoreAPI.ViewModels.ParticipantList.ParticipantListMetaDataViewModel)
        Dim APIResponse As Dictionary(Of String, Object)
        Dim metadata As New List(Of DorravoCoreAPI.ViewModels.ParticipantList.ParticipantListMetaDataViewModel)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim url As String = "api/participant/management/participantGroup/metaData/{participantGroupId}".Replace("{participantGroupId}", id)
            Dim response As HttpResponseMessage = client.GetAsync(url).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(APIResponse) Then
                metadata = JsonConvert.DeserializeObject(Of List(Of DorravoCoreAPI.ViewModels.ParticipantList.ParticipantListMetaDataViewModel))(APIResponse("data").ToString)
            End If

        End Using
        Return metadata
    End Function

    ''' <summary>
    ''' Flattens a nested dictionary into metadata rows: the outer key becomes Key, the inner key
    ''' Value and the inner value CategoryColor. {"Region": {"North": "Blue", "South": "Green"}}
    ''' gives two rows sharing the key Region. Returns True on a valid envelope.
    ''' </summary>
    Public Function UpdateParticipantGroupMetaData(id As Integer, metadata As Dictionary(Of String, Dictionary(Of String, String))) As Boolean
        Dim updateViewModel As New DorravoCoreAPI.ViewModels.ParticipantList.ParticipantListMetaDataUpdateViewModel
        updateViewModel.ParticipantListId = id
        updateViewModel.ParticipantListMetaData = New List(Of DorravoCoreAPI.ViewModels.ParticipantList.ParticipantListMetaDataViewModel)
        For Each entry In metadata
            For Each column In entry.Value
                updateViewModel.ParticipantListMetaData.Add(New DorravoCoreAPI.ViewModels.ParticipantList.ParticipantListMetaDataViewModel With {.Key = entry.Key, .Value = column.Key, .CategoryColor = column.Value})
            Next
        Next


        Return IsValidResponse(Post("api/participant/management/participantGroup/metaData/update", updateViewModel))
    End Function

    ''' <summary>
    ''' Returns the raw envelope with list information about a joined polling participant.
    ''' </summary>
    Public Function GetJoinedParticipantInfo(ByVal PollingParticipantId As String) As Dictionary(Of String, Object)
        Dim APIResponse As New Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.GetAsync("api/participantlist/join/participant/info/by/pollParticipant/" & PollingParticipantId).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

        End Using
        Return APIResponse
    End Function

    ''' <summary>
    ''' Posts participant data for validation against the global list and returns the data entry as
    ''' text, or an empty string on failure; the argument is untyped and serialized as it is.
    ''' </summary>
    Public Function ValidateParticipantDataFromGlobalPL(ByVal vpvm) As String
        Dim APIResponse As New Dictionary(Of String, Object)
        Dim result As String = String.Empty
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/participant/management/globalList/participant/validate/", vpvm).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
        End Using
        If IsValidResponse(APIResponse) Then
            result = APIResponse("data").ToString
        End If
        Return result
    End Function

    ''' <summary>
    ''' Creates participants in the global list from any enumerable of objects and reports whether
    ''' the envelope was valid.
    ''' </summary>
    Public Function CreateParticipantInGlobalList(ByVal lstGlpavm As IEnumerable(Of Object)) As Boolean
        Dim APIResponse As New Dictionary(Of String, Object)
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/participant/management/globalList/participant/create", lstGlpavm).Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
        End Using

        If IsValidResponse(APIResponse) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Send request to server to generate 2FA Qrcode uri and key
    ''' </summary> 
    Public Function GetQRCodeUriAndKey() As Dictionary(Of String, Object)
        Dim APIResponse As New Dictionary(Of String, Object)
        ' A handler with its own cookie container lets the saved two-factor cookie be sent with
        ' the request.
        Dim container As New System.Net.CookieContainer
        Dim clientHandler As New HttpClientHandler
        clientHandler.CookieContainer = container
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, clientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            ' The cookie is scoped to the base address, so it accompanies requests to this API.
            container.Add(client.BaseAddress, New System.Net.Cookie("Identity.TwoFactorUserId", _TwoFactorAuthToken))
            Dim response As HttpResponseMessage = client.GetAsync("api/authentication/qrcode/key").Result
            APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
        End Using

        If Not IsValidResponse(APIResponse) Then
            APIResponse = Nothing
        End If
        Return APIResponse
    End Function


    ''' <summary>
    ''' Takes verification code. Send request to server to verify 2FA code
    ''' </summary>
    ''' <param name="verificationCode">6 digit code generated by Google Authenticator</param>
    Public Function Verify2FACode(ByVal verificationCode As String, ByVal TargetAccessKey As String, ByVal AuthenticationOperation As String) As CredentialModel
        Dim APIResponse As New Dictionary(Of String, Object)
        Dim postdata As New TwoFALoginViewModelAPI

        postdata.Code = verificationCode
        Dim clientHandler As New HttpClientHandler
        Dim container As New System.Net.CookieContainer
        clientHandler.CookieContainer = container
        Dim _CredentialModel As CredentialModel = Nothing
        Dim APIErrorMessage As String = String.Empty
        Using client As New ProxyAwareHttpClient(_IsAutoProxy, clientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            container.Add(client.BaseAddress, New System.Net.Cookie("Identity.TwoFactorUserId", _TwoFactorAuthToken))
            ' The operation name picks the route: "LoginWith2FA" verifies a login code,
            ' "LoginWithRecoveryCode" a recovery code, and any other value verifies an
            ' authenticator app code.
            If AuthenticationOperation.Equals("LoginWith2FA") Then
                Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/authentication/verify/twofa/code", postdata).Result
                APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            ElseIf AuthenticationOperation.Equals("LoginWithRecoveryCode") Then
                Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/authentication/verify/twofa/recovery/code", postdata).Result
                APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            Else
                Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/authentication/verify/authenticator/app/code", postdata).Result
                APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            End If
            If IsValidResponse(APIResponse) Then

                ' The token request runs on the same client, so it carries the same cookies.
                Dim twoFactorResponse As HttpResponseMessage = client.GetAsync("api/authentication/token").Result
                _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "Called Get Async")
                Dim APITwoFactorResponse As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(twoFactorResponse.Content.ReadAsStringAsync().Result)
                _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "deserialized response")

                ' The login is stored only when the token envelope is valid and its message is not
                ' the password-change notice.
                If IsValidResponse(APITwoFactorResponse) And APITwoFactorResponse("message") <> "Password change is required" Then

                    _ActiveUserLoginData = JsonConvert.DeserializeObject(Of LoginAPIResponseModel)(APITwoFactorResponse("data").ToString)

                Else
                    APIErrorMessage = CStr(APITwoFactorResponse("message"))
                    ' The password-change notice gets a reset link marker appended before being
                    ' thrown.
                    If APIErrorMessage.Equals("Password change is required") Then
                        APIErrorMessage = APIErrorMessage & ". Change your password at: #link#https://www.voting-portal.example/resetpassword"
                    End If
                    Throw New Exception(APIErrorMessage)
                End If
            Else
                ' A rejected code throws the server's message.
                Throw New Exception(CStr(APIResponse("message")))
            End If
        End Using

        ' From here the flow matches the end of AuthenticateSessionAdminUsingAccessKey.
        If _ActiveUserLoginData IsNot Nothing Then
            Dim subDets As MelreTor.ViewModels.Subscription.SubscriptionGetViewModel = GetSubscriptionDetailsByUserId()

            _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "Get subscription details returned")
            If subDets IsNot Nothing Then
                ' The time zone is set before the credential model is built, for later date
                ' conversions.
                _CurrentSubscriptionsTimeZone = subDets.Timezone
                _Loger.LogInformation("CloudVoteAPIClient.AuthenticateSessionAdminUsingAccessKey", "credential data initialized")
                _CredentialModel = CType(PopulateCredientialsData(subDets, TargetAccessKey), CredentialModel)
            End If
        End If
        Return _CredentialModel
    End Function

    ''' <summary>
    ''' Builds the credential model returned by both login paths from subscription details, the
    ''' stored token and the access key. It is declared without a return type, so callers CType the
    ''' result; it needs _ActiveUserLoginData to be set.
    ''' </summary>
    Public Function PopulateCredientialsData(subscriptionDetails As MelreTor.ViewModels.Subscription.SubscriptionGetViewModel, ByVal TargetAccessKey As String)

        Dim _Model As New CredentialModel
        With _Model

            ' Same pipe-separated option format as in GetSubscription.
            .AdHocOptions = String.Format("MaxParticipants={0}|PushContentToParticipants={1}|MaxAnswersPerSlide={2}", subscriptionDetails.MaximumParticipants, subscriptionDetails.PushContentToParticipants.ToString, subscriptionDetails.MaxAnswersPerSlide)
            .AssemblyName = String.Empty
            ' The time of authentication is the local clock at the moment the model is built.
            .AuthenticationDateTime = Now
            .CredentialType = CredentialModel.CredentialTypeEnumeration.SessionAdmin
            .IsAuthenticated = True
            .ParticipantKey = String.Empty
            .SessionAdminKey = String.Empty
            .SessionKey = String.Empty
            .SubscriptionKey = subscriptionDetails.SubscriptionKey
            .WebAppID = subscriptionDetails.WebAppIdentifier
            .Token = _ActiveUserLoginData.Token
            .AccessKey = TargetAccessKey
            .SubscriptionId = subscriptionDetails.SubscriptionId
            .BrandLogoImagePath = subscriptionDetails.BrandLogo
            .JoinAccessKey = subscriptionDetails.AccessKeyNew
            .MaxParticipants = subscriptionDetails.MaximumParticipants
            .EnableTimeline = subscriptionDetails.EnableTimeline
            .ExpirationDate = subscriptionDetails.ExpirationDate
            .SubscriptionTypeId = subscriptionDetails.SubscriptionTypeId
            .SubscriptionPlanId = subscriptionDetails.SubscriptionPlanId
        End With
        Return _Model
    End Function

#End Region
#Region "Build Management Methods"
    ''' <summary>
    ''' Looks up a desktop app build record by build number; any exception returns Nothing, as does
    ''' an invalid envelope.
    ''' </summary>
    Public Function GetEZVoteConnectBuildByBuildNumber(ByVal buildNumber As String) As EZVoteConnectBuildViewModel
        Dim APIResponse As Dictionary(Of String, Object) = Nothing
        Dim build As EZVoteConnectBuildViewModel = Nothing

        Try
            Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
                client.BaseAddress = New Uri(_ApiBaseUri)
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                SetDefaultHeaders(client)


                Dim response As HttpResponseMessage

                response = client.GetAsync("api/participant/management/participantGroups/list").Result
                APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

                ' Only this response determines the result.
                response = client.GetAsync("api/ezvoteconnect/build/by/buildnumber/" & buildNumber).Result
                APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
                If IsValidResponse(APIResponse) Then
                    build = JsonConvert.DeserializeObject(Of EZVoteConnectBuildViewModel)(APIResponse("data").ToString)
                End If

            End Using
        Catch ex As Exception
            Return Nothing
        End Try
        Return build
    End Function
    ''' <summary>
    ''' Returns the latest desktop app build record; exceptions and invalid envelopes give Nothing.
    ''' </summary>
    Public Function GetEZVoteConnectLatestBuild() As EZVoteConnectBuildViewModel
        Dim latestEZVCBvm As EZVoteConnectBuildViewModel = Nothing
        Try
            Dim APIResponse As Dictionary(Of String, Object) = Nothing
            Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
                client.BaseAddress = New Uri(_ApiBaseUri)
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                SetDefaultHeaders(client)
                Dim response As HttpResponseMessage

                response = client.GetAsync("api/ezvoteconnect/build/latest").Result

                APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
                If IsValidResponse(APIResponse) Then
                    latestEZVCBvm = JsonConvert.DeserializeObject(Of EZVoteConnectBuildViewModel)(APIResponse("data").ToString)
                End If
            End Using
        Catch ex As Exception
            Return Nothing
        End Try

        Return latestEZVCBvm
    End Function

    ''' <summary>
    ''' Returns the last build released before the given expiry date; the date is posted as the JSON
    ''' body. Exceptions give Nothing.
    ''' </summary>
    Public Function GetEZVoteConnectLastEligibleBuild(ByVal expiryDate As DateTime) As EZVoteConnectBuildViewModel
        Dim latestEZVCBvm As EZVoteConnectBuildViewModel = Nothing
        Try
            Dim APIResponse As Dictionary(Of String, Object) = Nothing
            Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
                client.BaseAddress = New Uri(_ApiBaseUri)
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                SetDefaultHeaders(client)

                Dim response As HttpResponseMessage = client.PostAsJsonAsync("api/ezvoteconnect/build/before/expiry/", expiryDate).Result
                APIResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
                If IsValidResponse(APIResponse) Then
                    latestEZVCBvm = JsonConvert.DeserializeObject(Of EZVoteConnectBuildViewModel)(APIResponse("data").ToString)
                End If
            End Using
            Return latestEZVCBvm
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Async fetch of a subscription's settings; only the send is awaited, while reading the body
    ''' waits on .Result. Returns Nothing on an invalid envelope.
    ''' </summary>
    Public Async Function GetSubscriptionSettings(ByVal subscriptionId As Integer) As Task(Of MelreTor.ViewModels.Subscription.SubscriptionSettingsGetViewModel)
        Dim ret As Dictionary(Of String, Object)

        Dim SubscriptionSetting As MelreTor.ViewModels.Subscription.SubscriptionSettingsGetViewModel = Nothing

        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)
            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            SetDefaultHeaders(client)

            ' The subscription id is appended to the route as text.
            Dim response As HttpResponseMessage = Await client.GetAsync("api/subscription/settings/" + subscriptionId.ToString)

            ret = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)

            If IsValidResponse(ret) Then
                SubscriptionSetting = JsonConvert.DeserializeObject(Of MelreTor.ViewModels.Subscription.SubscriptionSettingsGetViewModel)(ret("data").ToString)
            End If
        End Using
        Return SubscriptionSetting
    End Function

    ''' <summary>
    ''' Async update of subscription settings; returns True on a valid envelope and logs the "error"
    ''' entry otherwise, under the UpdateTemplateSettings label.
    ''' </summary>
    Public Async Function UpdateSubscriptionSettings(ByVal subscriptionSetting As MelreTor.ViewModels.Subscription.SubscriptionSettingsUpdateViewModel) As Task(Of Boolean)
        _Loger.LogInformation("UpdateSubscriptionSettings", "started against: " & subscriptionSetting.SubscriptionId.ToString())


        Dim settingsUpdateResponse As Dictionary(Of String, Object)

        Dim ret As Boolean = False


        Using client As New ProxyAwareHttpClient(_IsAutoProxy, New HttpClientHandler, _proxyAddress, _Proxyport, _Proxyusername, _Proxypasswd, True)

            client.BaseAddress = New Uri(_ApiBaseUri)
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            SetDefaultHeaders(client)

            ' Only the PUT itself is awaited; the body is then read synchronously.
            Dim response As HttpResponseMessage = Await client.PutAsJsonAsync("api/subscription/setting/update", subscriptionSetting)
            settingsUpdateResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
            If IsValidResponse(settingsUpdateResponse) Then
                ret = True
            Else
                _Loger.LogInformation("UpdateTemplateSettings", "No valid response... Message: " & settingsUpdateResponse("error").ToString)
            End If
            _Loger.LogInformation("UpdateTemplateSettings", "end")
        End Using
        _Loger.LogInformation("UpdateTemplateSettings", "end")

        Return ret
    End Function

End Class
