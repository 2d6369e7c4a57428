' Reads and writes per-subscription settings as JSON in a lockbox, with default settings loaded
' from the application's XML configuration file. The settings read and write go through the shared
' CommonComponents lockbox. The plan app settings and the expiration check use the lockbox passed
' to the constructor. GetSetting builds on GetSettings, and GetSubscriptionAppSettings asks
' IsSubscriptionExpired which stored plan key to read.
Option Strict On

Imports LockboxManager
Imports MelreTor.Helpers
Imports MelreTor.ViewModels.Setting
Imports MelreTor.ViewModels.Subscription
Imports Newtonsoft.Json

Public Class LocalSubscriptionSettingsManager : Implements ISubscriptionSettingsManager
    ''' <summary>
    ''' Only GetSubscriptionAppSettings and IsSubscriptionExpired use this instance.
    ''' </summary>
    Private _LockboxManager As LockboxManager.LockboxManager = Nothing

    Sub New(lockboxManager As LockboxManager.LockboxManager)
        _LockboxManager = lockboxManager
    End Sub


    ''' <summary>
    ''' None of the async members await anything, so each runs synchronously and returns an already
    ''' completed task.
    ''' </summary>
    Public Async Function GetDefaultSettings() As Task(Of SubscriptionSettingsGetViewModel) Implements ISubscriptionSettingsManager.GetDefaultSettings
        Dim appConfig = New ObjectSerializer().DeserializeFromFile(Of SubscriptionSettingsGetViewModel)(CommonComponents.AppConfigXMLFilePath)
        Return appConfig
    End Function

    Public Async Function GetSettings(subscriptionId As Integer) As Task(Of SubscriptionSettingsGetViewModel) Implements ISubscriptionSettingsManager.GetSettings
        Dim toDecryptSettings = CommonComponents.MyLockboxManager.GetSubscriptionSettings(subscriptionId)
        ' Returns Nothing when the lockbox holds no settings for this subscription.
        Dim Settings As SubscriptionSettingsGetViewModel = If(toDecryptSettings IsNot Nothing, JsonConvert.DeserializeObject(Of SubscriptionSettingsGetViewModel)(toDecryptSettings), Nothing)

        Return Settings

    End Function

    Public Async Function GetSetting(name As String, subscriptionId As Integer) As Task(Of SettingGetViewModel) Implements ISubscriptionSettingsManager.GetSetting
        ' Blocks on GetSettings and returns the first setting whose key matches exactly, or
        ' Nothing when none matches or no settings are stored.
        Return GetSettings(subscriptionId).Result?.Settings.Where(Function(x) x.Key.Equals(name)).FirstOrDefault
    End Function

    Public Async Function SaveSettings(subscriptionId As Integer, settings As SubscriptionSettingsGetViewModel) As Task(Of Boolean) Implements ISubscriptionSettingsManager.SaveSettings

        Dim response = CommonComponents.MyLockboxManager.PutSubscriptionSettings(CInt(subscriptionId.ToString), JsonConvert.SerializeObject(settings))

        Return response
    End Function

    Public Async Function SaveSetting(setting As SubscriptionSettingsUpdateViewModel) As Task(Of Boolean) Implements ISubscriptionSettingsManager.SaveSetting

        Throw New NotImplementedException

    End Function

    ''' <summary>
    ''' The plan stored in the lockbox by the offline licence or the cloud sign-in: the subscription's standard
    ''' plan until the stored expiration date, the expired plan once it has passed. Empty when none is stored.
    ''' </summary>
    Public Function GetSubscriptionAppSettings(subscriptionId As Integer) As List(Of SubscriptionAppSetting)
        ' For example, subscription 42 before expiry reads the key "SubscriptionAppSettings42".
        Dim planKey As String = If(IsSubscriptionExpired(), "ExpirePlanAppSettings", "SubscriptionAppSettings" & subscriptionId.ToString)
        ' A missing key becomes an empty string, which deserializes to Nothing, so the fallback
        ' yields an empty list.
        Return If(JsonConvert.DeserializeObject(Of List(Of SubscriptionAppSetting))(If(_LockboxManager.GetString(planKey), String.Empty)), New List(Of SubscriptionAppSetting))
    End Function

    ''' <summary>True once the stored expiration date has passed, or when none is stored.</summary>
    Public Function IsSubscriptionExpired() As Boolean
        ' Compares against local time, and a date equal to now already counts as expired.
        Return _LockboxManager.GetMySubscriptionExpirationDate() <= Now
    End Function
End Class
