Imports EZVOTEConnect.EZVOTESubscriptionServices.Subscription
Imports LockboxManager
Imports Newtonsoft.Json
Imports SubscriptionModels
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports PollModels
Imports System.DirectoryServices.ActiveDirectory
Imports System.Net.NetworkInformation

''' <summary>
''' Activates an offline license by reading subscription settings from a license lockbox file and
''' checking them against this machine's domain or request ID. It then writes the resulting
''' credential and plan settings into the injected lockbox.
''' </summary>
Public Class OfflineLicenseManager
    ''' <summary>
    ''' Lockbox that LoadLicense writes activation values into; the license file itself is read
    ''' through a separate lockbox.
    ''' </summary>
    Private _LockboxManager As LockboxManager.LockboxManager
    Public Sub New(ByVal MyLockboxManager As LockboxManager.LockboxManager)
        _LockboxManager = MyLockboxManager
    End Sub

    ''' <summary>
    ''' The AES key and IV come from one Rfc2898DeriveBytes instance, so the key takes its first 32
    ''' bytes and the IV the next 16; this order must match the encrypting side.
    ''' </summary>
    Private Function Decrypt(ByVal filePath As String) As SubscriptionSettings
        Dim EzVoteLicenseKey As String = "<LICENSE_KEY_PLACEHOLDER>"
        Dim cipherTextBytes As Byte() = File.ReadAllBytes(filePath)
        Dim keyBytes As Byte()
        Dim IVBytes As Byte()

        ' Generate the keys using the same method as encryption
        Using aes As Aes = Aes.Create()
            Dim keyGenerator As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(EzVoteLicenseKey, New Byte() {&H0, &H0, &H0, &H0, &H0, &H0,
         &H0, &H0, &H0, &H0, &H0,
         &H0, &H0})
            aes.Key = keyGenerator.GetBytes(32)
            aes.IV = keyGenerator.GetBytes(16)

            ' Decrypt the file content
            Using memoryStream As MemoryStream = New MemoryStream()
                ' The CryptoStream must be disposed before memoryStream is read, so that the final
                ' padded block gets flushed into it.
                Using cryptoStream As CryptoStream = New CryptoStream(memoryStream, aes.CreateDecryptor(), CryptoStreamMode.Write)
                    cryptoStream.Write(cipherTextBytes, 0, cipherTextBytes.Length)
                End Using
                ' The plaintext is decoded as UTF-16, so the encrypted JSON must have been written
                ' as UTF-16 text.
                Dim jsonString As String = System.Text.Encoding.Unicode.GetString(memoryStream.ToArray)
                Return JsonConvert.DeserializeObject(Of SubscriptionSettings)(jsonString)
            End Using
        End Using
    End Function

    Public Function LoadLicense(ByVal filePath As String) As Boolean
        Try
            ' The license file is opened as its own lockbox, and its SubscriptionOfflineLicense
            ' entry holds the settings as JSON.
            Dim lockbox = New LockboxManager.LockboxManager(filePath)
            Dim sub1 = JsonConvert.DeserializeObject(Of SubscriptionSettings)(lockbox.GetString("SubscriptionOfflineLicense"))
            If sub1 IsNot Nothing Then
                ' Either check is enough; the request-ID check runs only when the domain check
                ' fails.
                If VerifyDomainName(sub1.DomainName) OrElse VerifyRequestId(sub1.RequestId) Then
                    ' The credential is built locally rather than fetched, with subscription key
                    ' 000000, id -1, 1000 participants, and the license's access key and expiry.
                    Dim newCredential = New PollModels.Credential With {.CredentialType = PollModels.Credential.CredentialTypeEnumeration.free, .SubscriptionKey = "000000", .WebAppID = SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration.ConnectWinClient, .AccessKey = sub1.AccessKey, .JoinAccessKey = sub1.AccessKey, .IsAuthenticated = True, .AuthenticationDateTime = Date.Now, .SubscriptionId = -1, .MaxParticipants = 1000, .EnableTimeline = True, .ExpirationDate = sub1.ExpirationDate, .SubscriptionType = PollModels.Credential.SubscriptionTypeEnumeration.Limited, .SubscriptionPlan = PollModels.Credential.SubscriptionPlanEnum.EzVoteConnectSS}
                    _LockboxManager.PutString("ExpirePlanAppSettings", JsonConvert.SerializeObject(sub1.ExpiredPlan))
                    ' With SubscriptionId -1 this key becomes SubscriptionAppSettings-1; the
                    ' details key below likewise becomes SubscriptionDetails000000.
                    _LockboxManager.PutString("SubscriptionAppSettings" & newCredential.SubscriptionId.ToString, JsonConvert.SerializeObject(sub1.StandardPlan))
                    _LockboxManager.PutString("MySubscriptionKey", newCredential.SubscriptionKey)
                    _LockboxManager.PutString("MySubscriptionId", newCredential.SubscriptionId.ToString)
                    _LockboxManager.PutDateTime("MySubscriptionExpirationDate", newCredential.ExpirationDate)
                    _LockboxManager.PutString("IsAuthenticated", True.ToString)
                    _LockboxManager.PutString("MostRecentAccessKey", newCredential.AccessKey)
                    _LockboxManager.PutString("MostRecentPassword", "")
                    _LockboxManager.PutDateTime("ActivationDateTime", Date.Now)
                    _LockboxManager.PutString("SubscriptionDetails" & newCredential.SubscriptionKey, JsonConvert.SerializeObject(newCredential))
                    _LockboxManager.PutString("ForceOffline", True.ToString)
                    Return True
                End If
            End If
        Catch ex As Exception
            ' An unreadable file or bad JSON lands here. A null settings object or failed checks
            ' also fall through, to the function's default False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A mismatch falls through to the function's default False, as does an exception.
    ''' </summary>
    Private Function VerifyRequestId(requestId As String) As Boolean
        Try
            If requestId = ThumbPrint.Value Then Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function VerifyDomainName(domainName As String) As Boolean
        Dim success As Boolean = False
        Try
            ' A null or empty domain in the license never matches.
            If Not String.IsNullOrEmpty(domainName) Then
                ' Get global IP Properties and compare the Domain Name 
                If Environment.UserDomainName.Equals(domainName, StringComparison.CurrentCultureIgnoreCase) Then
                    Return True
                ElseIf IPGlobalProperties.GetIPGlobalProperties().DomainName.Equals(domainName, StringComparison.CurrentCultureIgnoreCase) Then
                    Return True
                ElseIf Domain.GetCurrentDomain().Name.Equals(domainName, StringComparison.CurrentCultureIgnoreCase) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            success = False
        End Try
        Return success
    End Function

End Class
