' Wraps one FendeZo LockBox opened at construction and offers typed get and put calls for dates,
' date lists, strings and string lists, under caller keys, fixed key names or names built from a
' subscription id or key. Every call goes to the shared MyLockbox field, so all methods of one
' instance use the same store, and each Put writes the key its matching Get reads. Most date and
' string setters read the key back and return what the lockbox reports, while the JSON setters
' return True. Apart from the constructor and the two PollsSyncDateTime methods, each method wraps
' failures in a new Exception labelled with a method name and keeps the original as
' InnerException.
Imports FendeZo
Imports CloudVotePathsLocator

Public Class LockboxManager
    ''' <summary>
    ''' The one lockbox every method reads and writes; it is set only in the constructor, so every
    ''' call after New targets the same path.
    ''' </summary>
    Dim MyLockbox As LockBox

    Public Sub New(Optional path As String = "")
        ' An empty path, the default, falls back to the folder PathsLocator gives for
        ' DorravoLockboxPath; passing Nothing explicitly makes path.Equals throw
        ' NullReferenceException before any lockbox is created.
        If path.Equals("") Then path = PathsLocator.GetFolderPath(PathsLocator.LocationNames.DorravoLockboxPath)
        ' A failure opening the lockbox here reaches the caller unwrapped, unlike failures in the
        ' methods below.
        MyLockbox = New FendeZo.LockBox(path)
    End Sub

    Public Function GetDateTime(ByVal TargetKey As String) As Date
        Try
            Return MyLockbox.GetDateTime(TargetKey)
        Catch ex As Exception
            ' The outer exception is a plain Exception, so a caller catching a specific type must
            ' test InnerException instead.
            Throw New Exception("GetDateTime: ", ex)
        End Try
    End Function

    Public Function PutDateTime(ByVal TargetKey As String, ByVal TargetValue As Date) As Date
        Try
            MyLockbox.PutDateTime(TargetKey, TargetValue)
            ' Reading back after the write makes the result the lockbox's value for the key, not
            ' the TargetValue argument.
            Return MyLockbox.GetDateTime(TargetKey)
        Catch ex As Exception
            Throw New Exception("PutDateTime: ", ex)
        End Try
    End Function

    Public Function GetDateTimeList(TargetKey As String) As List(Of Date)
        Try
            Return MyLockbox.GetDateTimeList(TargetKey)
        Catch ex As Exception
            Throw New Exception("GetDateTimeList: ", ex)
        End Try
    End Function

    Public Function PutDateTimeList(ByVal TargetKey As String, ByVal TargetValue As List(Of Date)) As List(Of Date)
        Try
            MyLockbox.PutDateTimeList(TargetKey, TargetValue)
            ' The result comes from GetDateTimeList after the write, not from TargetValue.
            Return MyLockbox.GetDateTimeList(TargetKey)
        Catch ex As Exception
            Throw New Exception("PutDateTimeList: ", ex)
        End Try
    End Function

    Public Function GetString(ByVal TargetKey As String) As String
        Try
            Return MyLockbox.GetString(TargetKey)
        Catch ex As Exception
            Throw New Exception("GetString: ", ex)
        End Try
    End Function

    Public Function PutString(ByVal TargetKey As String, ByVal TargetValue As String) As String
        Try
            MyLockbox.PutString(TargetKey, TargetValue)
            Return MyLockbox.GetString(TargetKey)
        Catch ex As Exception
            Throw New Exception("PutString: ", ex)
        End Try
    End Function

    Public Function GetStringList(TargetKey As String) As List(Of String)
        Try
            Return MyLockbox.GetStringList(TargetKey)
        Catch ex As Exception
            Throw New Exception("GetStringList: ", ex)
        End Try
    End Function

    Public Function PutStringList(ByVal TargetKey As String, ByVal TargetValue As List(Of String)) As List(Of String)
        ' Notice that this method doesn't do a get
        Try
            MyLockbox.PutStringList(TargetKey, TargetValue)
            Return TargetValue
        Catch ex As Exception
            Throw New Exception("PutStringList: ", ex)
        End Try
    End Function

    Public Function GetActivationDateTime() As Date
        Try
            ' Uses the same fixed key name as PutActivationDateTime; the two strings must stay
            ' identical or reads miss writes.
            Return MyLockbox.GetDateTime("ActivationDateTime")
        Catch ex As Exception
            Throw New Exception("GetActivationDateTime: ", ex)
        End Try
    End Function

    Public Function PutActivationDateTime(ByVal TargetValue As Date) As Date
        Try
            MyLockbox.PutDateTime("ActivationDateTime", TargetValue)
            Return MyLockbox.GetDateTime("ActivationDateTime")
        Catch ex As Exception
            Throw New Exception("PutActivationDateTime: ", ex)
        End Try
    End Function

    ''' <summary>
    ''' With subscriptionId 42 this reads "TemplatesLastSyncDate42"; with no date stored it
    ''' returns Date.MinValue.
    ''' </summary>
    Public Function GetTemplatesLastSyncDate(subscriptionId As Integer) As Date
        ' Nothing for a Date is Date.MinValue, but this initial value is replaced on success and
        ' never reaches the caller on failure, since the catch rethrows.
        Dim reply As Date = Nothing
        Try
            reply = MyLockbox.GetDateTime("TemplatesLastSyncDate" & subscriptionId)
        Catch ex As Exception
            Throw New Exception("GetTemplatesLastSyncDate: ", ex)
        End Try
        Return reply
    End Function

    ''' <summary>
    ''' This writes the key that GetTemplatesLastSyncDate reads: "TemplatesLastSyncDate" & subscriptionId.
    ''' </summary>
    Public Sub PutTemplatesLastSyncDate(subscriptionId As Integer, ByVal TargetValue As Date)
        Try
            ' The Integer is joined by &, so subscriptionId 7 writes "TemplatesLastSyncDate7";
            ' being a Sub, this returns no read-back value, so callers use
            ' GetTemplatesLastSyncDate to see it.
            MyLockbox.PutDateTime("TemplatesLastSyncDate" & subscriptionId, TargetValue)
        Catch ex As Exception
            Throw New Exception("PutTemplatesLastSyncDate: ", ex)
        End Try
    End Sub

    Public Function GetAutoLoginExpirationDateTime() As Date
        Try
            ' No method in this class writes the AutoLoginExpirationDateTime key.
            Return MyLockbox.GetDateTime("AutoLoginExpirationDateTime")
        Catch ex As Exception
            Throw New Exception("GetAutoLoginExpirationDateTime: ", ex)
        End Try
    End Function

    Public Function GetMostRecentAccessKey() As String
        Try
            ' MostRecentAccessKey and MostRecentPassword are fixed keys read with GetString;
            ' nothing in this class changes the value on the way in or out.
            Return MyLockbox.GetString("MostRecentAccessKey")
        Catch ex As Exception
            Throw New Exception("GetMostRecentAccessKey: ", ex)
        End Try
    End Function

    Public Function PutMostRecentAccessKey(ByVal TargetValue As String) As String
        Try
            MyLockbox.PutString("MostRecentAccessKey", TargetValue)
            Return MyLockbox.GetString("MostRecentAccessKey")
        Catch ex As Exception
            Throw New Exception("PutMostRecentAccessKey: ", ex)
        End Try
    End Function

    Public Function GetMostRecentPassword() As String
        Try
            Return MyLockbox.GetString("MostRecentPassword")
        Catch ex As Exception
            Throw New Exception("GetMostRecentPassword: ", ex)
        End Try
    End Function

    Public Function PutMostRecentPassword(ByVal TargetValue As String) As String
        Try
            MyLockbox.PutString("MostRecentPassword", TargetValue)
            Return MyLockbox.GetString("MostRecentPassword")
        Catch ex As Exception
            Throw New Exception("MostRecentPassword: ", ex)
        End Try
    End Function

    Public Function GetMySubscriptionKey() As String
        Try
            Return MyLockbox.GetString("MySubscriptionKey")
        Catch ex As Exception
            Throw New Exception("GetMySubscriptionKey: ", ex)
        End Try
    End Function

    Public Function PutMySubscriptionKey(ByVal TargetValue As String) As String
        Try
            MyLockbox.PutString("MySubscriptionKey", TargetValue)
            Return MyLockbox.GetString("MySubscriptionKey")
        Catch ex As Exception
            Throw New Exception("PutMySubscriptionKey: ", ex)
        End Try
    End Function

    Public Function GetMySubscriptionId() As String
        Try
            ' The id is held as text, so this returns a String even though PutMySubscriptionId
            ' takes an Integer; callers needing a number must parse it.
            Return MyLockbox.GetString("MySubscriptionId")
        Catch ex As Exception
            Throw New Exception("GetMySubscriptionId: ", ex)
        End Try
    End Function

    Public Function PutMySubscriptionId(ByVal TargetValue As Integer) As String
        Try
            ' PutMySubscriptionId(15) stores "15" under MySubscriptionId and returns that String
            ' read back, not the Integer.
            MyLockbox.PutString("MySubscriptionId", TargetValue.ToString)
            Return MyLockbox.GetString("MySubscriptionId")
        Catch ex As Exception
            Throw New Exception("PutMySubscriptionId: ", ex)
        End Try
    End Function

    Public Function GetMySubscriptionExpirationDate() As Date
        Try
            Return MyLockbox.GetDateTime("MySubscriptionExpirationDate")
        Catch ex As Exception
            Throw New Exception("GetMySubscriptionExpirationDate: ", ex)
        End Try
    End Function

    Public Function PutMySubscriptionExpirationDate(ByVal TargetValue As Date) As Date
        Try
            MyLockbox.PutDateTime("MySubscriptionExpirationDate", TargetValue)
            Return MyLockbox.GetDateTime("MySubscriptionExpirationDate")
        Catch ex As Exception
            Throw New Exception("PutMySubscriptionExpirationDate: ", ex)
        End Try
    End Function

    ''' <summary>
    ''' Tracks the date and time that all EZvote pptx files
    ''' should be purged.
    ''' </summary>
    ''' <returns>Date</returns>
    Public Function GetEZVotePPTXPurgeDateTime() As Date
        Try
            Return MyLockbox.GetDateTime("EZVotePPTXPurgeDateTime")
        Catch ex As Exception
            Throw New Exception("GetEZVotePPTXPurgeDateTime: ", ex)
        End Try
    End Function

    Public Function PutEZVotePPTXPurgeDateTime(ByVal TargetValue As Date) As Date
        Try
            MyLockbox.PutDateTime("EZVotePPTXPurgeDateTime", TargetValue)
            Return MyLockbox.GetDateTime("EZVotePPTXPurgeDateTime")
        Catch ex As Exception
            Throw New Exception("PutEZVotePPTXPurgeDateTime: ", ex)
        End Try
    End Function

    Public Function GetAppSettings(ByVal subscriptionKey As String) As String
        Try
            ' Each subscription key has its own entry: subscriptionKey "abc" reads
            ' "AppSettingsabc", the same key PutAppSettings writes.
            Return MyLockbox.GetString("AppSettings" & subscriptionKey)
        Catch ex As Exception
            Throw New Exception("GetAppSettings: ", ex)
        End Try
    End Function

    Public Function GetProxySettings() As String
        Try
            Return MyLockbox.GetString("ProxySettings")
        Catch ex As Exception
            Throw New Exception("GetProxySettings ", ex)
        End Try
    End Function

    Public Function PutProxySettings(ByVal jsonFormattedData As String) As Boolean
        Try
            MyLockbox.PutString("ProxySettings", jsonFormattedData)
            ' True is the only value this returns; a failed write leaves through the rethrow
            ' below, so callers learn of failure from the exception, not from False.
            Return True
        Catch ex As Exception
            PutProxySettings = False
            Throw New Exception("PutProxySettings: ", ex)
        End Try
    End Function

    Public Function PutAppSettings(ByVal subscriptionKey As String, ByVal jsonFormattedData As String) As Boolean
        Try
            MyLockbox.PutString("AppSettings" & subscriptionKey, jsonFormattedData)
            Return True
        Catch ex As Exception
            PutAppSettings = False
            Throw New Exception("PutAppSettings: ", ex)
        End Try
    End Function

    Public Function PutSubscriptionSettings(ByVal subscriptionId As Integer, ByVal jsonFormattedData As String) As Boolean
        Try
            ' subscriptionId 7 gives the key "SubscriptionSettings7"; this id-based family is
            ' separate from the AppSettings, Playlist and SubscriptionDetails keys, which are
            ' built from a subscriptionKey string.
            MyLockbox.PutString("SubscriptionSettings" & subscriptionId.ToString, jsonFormattedData)
            Return True
        Catch ex As Exception
            PutSubscriptionSettings = False
            Throw New Exception("PutSubscriptionSettings", ex)
        End Try
    End Function

    Public Function GetSubscriptionSettings(ByVal subscriptionId As Integer) As String
        Try
            ' Reads the key PutSubscriptionSettings writes; both call ToString on the id, so the
            ' two build the same name for the same id.
            Return MyLockbox.GetString("SubscriptionSettings" & subscriptionId.ToString)
        Catch ex As Exception
            Throw New Exception("GetSubscriptionSettings: ", ex)
        End Try
    End Function

    Public Function PutPollsSyncDateTime(ByVal syncDateTime As Date) As Boolean
        ' With no Try here, a lockbox failure reaches the caller as the original exception, not
        ' wrapped with the method name.
        MyLockbox.PutDateTime("PollsSyncDateTime", syncDateTime)
        Return True
    End Function

    Public Function GetPollsSyncDateTime() As Date
        ' Like its setter, this passes lockbox exceptions through unwrapped.
        Return MyLockbox.GetDateTime("PollsSyncDateTime")
    End Function

    Public Function PutPlaylistsData(ByVal subscriptionKey As String, ByVal jsonFormattedData As String) As Boolean
        Try
            ' The prefix is "Playlist" though the method says Playlists; GetPlaylistsData builds
            ' the same prefix, and the two must stay in step.
            MyLockbox.PutString("Playlist" & subscriptionKey, jsonFormattedData)
            Return True
        Catch ex As Exception
            PutPlaylistsData = False
            Throw New Exception("PutPlaylistsData: ", ex)
        End Try
    End Function

    Public Function GetPlaylistsData(ByVal subscriptionKey As String) As String
        Try
            Return MyLockbox.GetString("Playlist" & subscriptionKey)
        Catch ex As Exception
            Throw New Exception("GetPlaylistsData: ", ex)
        End Try
    End Function

    Public Function PutSubscriptionDetails(ByVal subscriptionKey As String, ByVal jsonFormattedData As String) As Boolean
        Try
            ' SubscriptionDetails is keyed by subscriptionKey while SubscriptionSettings is keyed
            ' by the Integer id, so the two can't be looked up with the same argument.
            MyLockbox.PutString("SubscriptionDetails" & subscriptionKey, jsonFormattedData)
            Return True
        Catch ex As Exception
            PutSubscriptionDetails = False
            Throw New Exception("PutSubscriptionDetails: ", ex)
        End Try
    End Function

    Public Function GetSubscriptionDetails(ByVal subscriptionKey As String) As String
        Try
            Return MyLockbox.GetString("SubscriptionDetails" & subscriptionKey)
        Catch ex As Exception
            Throw New Exception("GetSubscriptionDetails: ", ex)
        End Try
    End Function

    Public Sub UpdateLockboxFile()
        Try
            ' Only forwards to the lockbox's UpdateFile; no Get or Put method in this class calls
            ' it, so callers decide when it runs.
            MyLockbox.UpdateFile()
        Catch ex As Exception
            Throw New Exception("UpdateLockboxFile: ", ex)
        End Try
    End Sub

End Class
