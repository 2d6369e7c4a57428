Imports MelreTor.ViewModels.Setting
Imports MelreTor.ViewModels.Subscription

''' <summary>
''' The subscription's settings as the cloud holds them, read and saved through the program's
''' CloudVoteAPIClient; LocalSubscriptionSettingsManager is the copy kept in the lockbox.
''' </summary>
Public Class CloudSubscriptionSettingsManager : Implements ISubscriptionSettingsManager

    ''' <summary>
    ''' Reads the defaults from the local app config XML file, not from the cloud. With no Await,
    ''' the body runs synchronously and returns an already completed task.
    ''' </summary>
    Public Async Function GetDefaultSettings() As Task(Of SubscriptionSettingsGetViewModel) Implements ISubscriptionSettingsManager.GetDefaultSettings
        Return New ObjectSerializer().DeserializeFromFile(Of SubscriptionSettingsGetViewModel)(CommonComponents.AppConfigXMLFilePath)
    End Function

    Public Function GetSettings(subscriptionId As Integer) As Task(Of SubscriptionSettingsGetViewModel) Implements ISubscriptionSettingsManager.GetSettings
        Return CommonComponents.CloudVoteApiClientObj.GetSubscriptionSettings(subscriptionId)
    End Function

    Public Async Function GetSetting(name As String, subscriptionId As Integer) As Task(Of SettingGetViewModel) Implements ISubscriptionSettingsManager.GetSetting
        Dim settings = Await GetSettings(subscriptionId)
        ' Returns Nothing if the settings, their list or a matching key is missing. If a key
        ' appears more than once, the first match wins.
        Return settings?.Settings?.FirstOrDefault(Function(x) x.Key.Equals(name))
    End Function

    Public Async Function SaveSettings(subscriptionId As Integer, settings As SubscriptionSettingsGetViewModel) As Task(Of Boolean) Implements ISubscriptionSettingsManager.SaveSettings
        ' Starts True, so an empty settings list reports success.
        Dim saved As Boolean = True
        For Each setting In settings.Settings
            ' Saves run one at a time in list order. Because saved sits after AndAlso, a failed
            ' save does not skip the later ones, and the result is True only if every save
            ' succeeded.
            saved = Await SaveSetting(New SubscriptionSettingsUpdateViewModel With {.SubscriptionId = subscriptionId, .SettingName = setting.Key, .SettingValue = setting.Value}) AndAlso saved
        Next
        Return saved
    End Function

    Public Function SaveSetting(setting As SubscriptionSettingsUpdateViewModel) As Task(Of Boolean) Implements ISubscriptionSettingsManager.SaveSetting
        Return CommonComponents.CloudVoteApiClientObj.UpdateSubscriptionSettings(setting)
    End Function
End Class
