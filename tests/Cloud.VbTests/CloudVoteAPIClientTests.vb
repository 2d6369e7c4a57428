Imports System.IO.Compression
Imports System.Net
Imports System.Security.Cryptography
Imports CloudVoteAPIClientLibrary
Imports DorravoCoreAPI.ViewModels.ParticipantManagement
Imports MelreTor.ViewModels.Polling
Imports MelreTor.ViewModels.Subscription
Imports MelreTor.ViewModels.Template

''' <summary>
''' The cloud jobs through CloudVoteAPIClient against the cloud API stand-in. The client keeps its
''' sign-in in shared state, so these tests run one after another in this one class.
''' </summary>
Public Class CloudVoteAPIClientTests
    Implements IClassFixture(Of CloudApiServerFixture)

    ''' <summary>
    ''' The subscription given to every paid account: AccessKeyNew comes back as the credential's
    ''' JoinAccessKey, and the three limits come back joined in AdHocOptions, with the JSON true
    ''' written as True.
    ''' </summary>
    Private Const Subscription As String = "{""SubscriptionKey"":""SUB-1"",""ExpirationDate"":""2030-01-31T00:00:00"",""MaximumParticipants"":250," &
        """PushContentToParticipants"":true,""MaxAnswersPerSlide"":8,""AccessKeyNew"":""JOIN42"",""Timezone"":""UTC"",""WebAppIdentifier"":13,""SubscriptionPlanId"":2}"
    Private ReadOnly _server As CloudApiServerFixture

    ''' <summary>
    ''' xUnit creates one fixture for the whole class and passes that same instance to each test, so
    ''' every test talks to the same server process and its accounts.
    ''' </summary>
    Public Sub New(server As CloudApiServerFixture)
        _server = server
    End Sub

    ''' <summary>
    ''' Registers the account with password pw, then signs in; callers drop the credential and
    ''' create new clients, relying on the shared sign-in state, so each test uses an access key of
    ''' its own.
    ''' </summary>
    Private Function PaidSignIn(accessKey As String) As CredentialModel
        _server.SetAccount("{""AccessKey"":""" & accessKey & """,""Password"":""pw"",""Subscription"":" & Subscription & "}")
        Return New CloudVoteAPIClient().AuthenticateSessionAdminUsingAccessKey(accessKey, "pw")
    End Function

    ''' <summary>
    ''' One must-vote slide with one question, answers Yes (ordinal 1) and No (ordinal 2), and one
    ''' metadata pair Room=A1, all of which the tests read back.
    ''' </summary>
    Private Shared Function OneSlideTemplate(name As String) As TemplateUploadViewModel
        Dim question As New QuestionViewModel With {.Text = "Approve?", .Answers = New List(Of AnswerViewModel) From {
            New AnswerViewModel With {.AnswerOrdinal = 1, .AnswerText = "Yes"}, New AnswerViewModel With {.AnswerOrdinal = 2, .AnswerText = "No"}}}
        Return New TemplateUploadViewModel With {.TemplateName = name,
            .Slides = New List(Of SlideViewModel) From {New SlideViewModel With {.SlideOrdinal = 1, .IsMustVote = True, .Questions = New List(Of QuestionViewModel) From {question}}},
            .TemplateMetaData = New List(Of TemplateMetaDataViewModel) From {New TemplateMetaDataViewModel With {.MetaDataKey = "Room", .MetaDataValue = "A1"}}}
    End Function

    ''' <summary>The code an authenticator app shows for the shared key now (RFC 6238).</summary>
    Private Shared Function AuthenticatorCode(sharedKey As String) As String
        ' The key is read as uppercase base32 with no padding: each character becomes its 5-bit
        ' index, and bits are cut into whole bytes, dropping a shorter tail, so 16 characters give
        ' 80 bits and 10 bytes.
        Const Alphabet As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ234567"
        Dim bits = String.Concat(sharedKey.Select(Function(c) Convert.ToString(Alphabet.IndexOf(c), 2).PadLeft(5, "0"c)))
        Dim secret = Enumerable.Range(0, bits.Length \ 8).Select(Function(i) Convert.ToByte(bits.Substring(i * 8, 8), 2)).ToArray()
        ' The counter counts 30-second steps since the Unix epoch as 64 bits; on a little-endian
        ' machine the reverse turns BitConverter's bytes into the big-endian order that the HMAC
        ' is computed over.
        Dim counter = BitConverter.GetBytes(DateTimeOffset.UtcNow.ToUnixTimeSeconds() \ 30)
        Array.Reverse(counter)
        Dim hash = New HMACSHA1(secret).ComputeHash(counter)
        ' The low 4 bits of the last of the 20 HMAC-SHA1 bytes give an offset of 0 to 15, so the
        ' four bytes read end at index 18 at most; masking with 7F clears the sign bit.
        Dim offset = hash(19) And &HF
        Dim binary = ((hash(offset) And &H7F) << 24) Or (CInt(hash(offset + 1)) << 16) Or (CInt(hash(offset + 2)) << 8) Or hash(offset + 3)
        ' Six digits with leading zeros kept: a truncated value of 2,001,234 gives 001234.
        Return (binary Mod 1000000).ToString("D6")
    End Function

    <Fact>
    Public Sub SignInWithoutSubscriptionIsRefusedAsUnpaid()
        Dim client As New CloudVoteAPIClient()
        ' No account is set up through the hook for this key; sign-in must give Nothing without
        ' throwing, and the app settings must come back as an empty list.
        Assert.Null(client.AuthenticateSessionAdminUsingAccessKey("unpaid@example.org", "pw"))
        Assert.Empty(client.GetSubscriptionAppSettings())
    End Sub

    <Fact>
    Public Async Function SignInWithSubscriptionGivesItsLimitsAndSettings() As Task
        _server.SetAccount("{""AccessKey"":""paid@example.org"",""Password"":""pw"",""Subscription"":" & Subscription &
                           ",""AppSettings"":[{""AppSettingId"":3,""AppSettingTitle"":""Timeline"",""Value"":""true""}]}")
        Dim client As New CloudVoteAPIClient()
        Dim credential = client.AuthenticateSessionAdminUsingAccessKey("paid@example.org", "pw")
        Assert.Equal("JOIN42", credential.JoinAccessKey)
        Assert.Equal("MaxParticipants=250|PushContentToParticipants=True|MaxAnswersPerSlide=8", credential.AdHocOptions)
        Assert.Equal("Timeline", client.GetSubscriptionAppSettings().Single().AppSettingTitle)

        ' The update comes first, and the read must then show fr under the key Language for the
        ' same subscription id.
        Assert.True(Await client.UpdateSubscriptionSettings(New SubscriptionSettingsUpdateViewModel With {.SubscriptionId = credential.SubscriptionId, .SettingName = "Language", .SettingValue = "fr"}))
        Dim settings = Await client.GetSubscriptionSettings(credential.SubscriptionId)
        Assert.Equal("fr", settings.Settings.Single(Function(s) s.Key = "Language").Value)
    End Function

    <Fact>
    Public Sub SignInWithTwoFactorNeedsTheAuthenticatorCode()
        _server.SetAccount("{""AccessKey"":""2fa@example.org"",""Password"":""pw"",""TwoFactorEnabled"":true,""Subscription"":" & Subscription & "}")
        Dim client As New CloudVoteAPIClient()
        Dim prompt As LoginResponseViewModel = Nothing
        ' The handler keeps the flags from the last time the event was raised; if it is never
        ' raised, prompt stays Nothing and the next assert fails on a null reference.
        AddHandler client.TwoFactorEnabled, Sub(flags) prompt = flags

        ' Before an authenticator is set up, sign-in throws and reports TwoFactorSetup False;
        ' verifying a code from the shared key with VerifyAuthApp then completes the setup.
        Assert.Throws(Of Exception)(Function() client.AuthenticateSessionAdminUsingAccessKey("2fa@example.org", "pw"))
        Assert.False(prompt.TwoFactorSetup)
        Dim sharedKey As String = client.GetQRCodeUriAndKey()("data")("sharedKey").ToString()
        Assert.NotNull(client.Verify2FACode(AuthenticatorCode(sharedKey), "2fa@example.org", "VerifyAuthApp"))

        ' After setup, sign-in still throws but reports TwoFactorSetup True; only LoginWith2FA
        ' with a valid code returns the credential, and a malformed code throws.
        Assert.Throws(Of Exception)(Function() client.AuthenticateSessionAdminUsingAccessKey("2fa@example.org", "pw"))
        Assert.True(prompt.TwoFactorSetup)
        Assert.Throws(Of Exception)(Function() client.Verify2FACode("12345x", "2fa@example.org", "LoginWith2FA"))
        Assert.Equal("JOIN42", client.Verify2FACode(AuthenticatorCode(sharedKey), "2fa@example.org", "LoginWith2FA").JoinAccessKey)
    End Sub

    <Fact>
    Public Sub UploadedTemplatesAreListedAndLoadAsSessions()
        PaidSignIn("templates@example.org")
        Dim client As New CloudVoteAPIClient()
        Dim templateId = client.UploadTemplate(OneSlideTemplate("Budget vote"))
        Assert.Contains(client.GetTemplatesInfoByUserId(), Function(t) t.TemplateId = templateId AndAlso t.TemplateName = "Budget vote")
        Dim session = client.GetTemplateSession(templateId)
        Assert.Equal({"Yes", "No"}, session.Slides.Single().Question.Answers.Select(Function(a) a.AnswerText))
        Assert.Equal("A1", session.MetadataKeyValuePairs.Single().MetadataValue)

        ' A slide deck goes up through the tus upload and comes back as a template of its slides.
        Dim deck = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pptx")
        ' The deck holds only two slide entry names with no content, and the template made from it
        ' must have exactly two slides.
        Using zip = ZipFile.Open(deck, ZipArchiveMode.Create)
            zip.CreateEntry("ppt/slides/slide1.xml")
            zip.CreateEntry("ppt/slides/slide2.xml")
        End Using
        Dim uploadUrl As String = String.Empty
        Dim created = client.UploadPPTX(deck, "Deck", uploadUrl)
        Assert.Equal(2, client.GetTemplateSession(CInt(created.Single())).Slides.Count)
    End Sub

    <Fact>
    Public Sub UploadedPollingDataIsListedWithItsResponseCounts()
        PaidSignIn("polls@example.org")
        Dim client As New CloudVoteAPIClient()
        Dim templateId = client.UploadTemplate(OneSlideTemplate("Morning"))
        ' Ordinals 1, 1 and 3 give keypads K1, K1 and K3, so the counts per answer are 2, 0 and 1,
        ' which the assert below checks.
        Dim responses = {1, 1, 3}.Select(Function(ordinal) New ParticipantResponseViewModel With {.AnswerOrdinal = ordinal, .KeypadId = "K" & ordinal}).ToList()
        Dim polled As New PolledDataViewModel With {.TemplateId = templateId, .SessionName = "Morning poll", .StartDate = Date.Now, .EndDate = Date.Now,
            .PolledSlidesViewModel = New List(Of PolledSlideViewModel) From {New PolledSlideViewModel With {.SlideOrdinal = 1, .PollOrdinal = 1, .PollAnswerCount = 3, .ParticipantsResponse = responses}},
            .PollingParticipantsViewModel = New List(Of PollingParticipantViewModel), .PollingSessionMessagesViewModel = New List(Of PollingSessionMessageViewModel)}

        Dim pollingDataId = client.UploadPollingData(polled)
        Assert.Contains(client.GetPollsInfoByUserId(), Function(p) p.PollingDataId = pollingDataId AndAlso p.TemplateName = "Morning poll")
        Dim session As PollModels.Session = client.GetPollSession(pollingDataId)("session")
        Assert.Equal({2, 0, 1}, session.Polls.Single().ResponsesPerAnswer.Take(3))
    End Sub

    <Fact>
    Public Sub ParticipantGroupPollsAndKeepsItsVotes()
        PaidSignIn("people@example.org")
        Dim client As New CloudVoteAPIClient()
        Dim people = New List(Of Dictionary(Of String, String)) From {
            New Dictionary(Of String, String) From {{"Name", "Ann"}, {"Keypad", "11"}}, New Dictionary(Of String, String) From {{"Name", "Bob"}, {"Keypad", "12"}}}
        Dim ids = client.CreateParticipantsInGlobalList(people)
        Assert.True(client.CreateParticipantGroup(New ParticipantGroupAddViewModel With {.Name = "Board", .ParticipantUniqueIds = ids}))
        ' Single expects the new group to be the account's only group, which depends on this
        ' test's fresh access key.
        Dim groupId = client.GetParticipantGroups().Single().ParticipantListId
        Assert.Equal({"Ann", "Bob"}, client.GetParticipantGroup(groupId).ParticipantListData.Where(Function(r) r.Key = "Name").Select(Function(r) r.Value))

        ' The polling's access key is exchanged for a join token, and Ann is saved as a
        ' participant with her unique id under that token.
        Dim polling = client.StartPolling(client.UploadTemplate(OneSlideTemplate("Board vote")), "", groupId)
        Dim participantId = client.SavePollingParticipant(New PollingParticipantAddViewModel With {.PollingDataId = polling.PollingDataId, .ParticipantName = "Ann", .ParticipantUniqueId = ids(0)}, client.GetJoinPollingToken(polling.AccessKey))
        Dim slideId = client.GetPollingDataDetails(polling.PollingDataId).PolledSlides.Single().SlideId
        ' Ann answers 2 from keypad 11 on the poll's only slide; a non-zero id counts as saved,
        ' and the reloaded details must hold that one answer.
        Assert.NotEqual(0, client.SaveParticipantResponse(New ParticipantResponseAddViewModel With {.AnswerOrdinal = 2, .KeypadId = "11", .PolledSlideId = slideId, .PollingParticipantId = participantId}))
        Assert.Equal(2, client.GetPollingDataDetails(polling.PollingDataId).PolledSlides.Single().ParticipantsResponse.Single().AnswerOrdinal)
    End Sub

    <Fact>
    Public Sub FailedSignInReportsTheServiceAndLeavesNoToken()
        Dim client As New CloudVoteAPIClient()
        ' A sign-in with the right password comes first, so the Nothing results below show that
        ' the refused sign-in left no usable token behind.
        client.AuthenticateSessionAdminUsingAccessKey("errors@example.org", "right")
        Dim refused = Assert.Throws(Of Exception)(Function() client.AuthenticateSessionAdminUsingAccessKey("errors@example.org", "wrong"))
        Assert.StartsWith("Unable to authenticate. Please double-check your spelling", refused.Message)
        Assert.Null(client.GetTemplatesInfoByUserId())
        ' The poll lists, too, give Nothing for the service's error reply instead of failing on it.
        Assert.Null(client.GetPollsInfoByUserId())
        Assert.Null(client.GetArchivedPollsInfoByUserId())
        Assert.Null(client.GetDeletedPollsByUserId())
    End Sub

    <Fact>
    Public Sub SubscriptionReplyWithANullFieldOrNoBodyIsReadWithoutFailing()
        PaidSignIn("envelope@example.org")
        ' A server of the test's own answers the subscription call as the service may: with a null
        ' error field, then with an empty body.
        Dim url = CloudApiServerFixture.FreeLoopbackUrl()
        ' The listener answers exactly two requests in order, each with the default status 200:
        ' first a full reply with a null error field, then an empty body.
        Dim listener As New HttpListener()
        listener.Prefixes.Add(url & "/")
        listener.Start()
        Task.Run(Sub()
                     For Each reply In {"{""status"":""Success"",""message"":""Success"",""data"":" & Subscription & ",""error"":null}", ""}
                         Dim context = listener.GetContext()
                         Dim body = Text.Encoding.UTF8.GetBytes(reply)
                         context.Response.OutputStream.Write(body, 0, body.Length)
                         context.Response.Close()
                     Next
                 End Sub)
        Try
            ' Clients created after this call go to the test's server; the Finally block points
            ' them back at the fixture so later tests reach it again.
            CloudApiServerFixture.PointClientsAt(url)
            Dim client As New CloudVoteAPIClient()
            ' The first call reads the subscription from the data field; the second gets the empty
            ' body and must give Nothing instead of throwing.
            Assert.Equal("SUB-1", client.GetSubscription("").SubscriptionKey)
            Assert.Null(client.GetSubscription(""))
        Finally
            CloudApiServerFixture.PointClientsAt(_server.Url)
            listener.Close()
        End Try
    End Sub
End Class
