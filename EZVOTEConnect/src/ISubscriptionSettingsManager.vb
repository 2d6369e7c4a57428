' Asynchronous contract for reading and saving subscription settings, as a whole set or by name,
' plus defaults not tied to any subscription.
Imports MelreTor.ViewModels.Setting
Imports MelreTor.ViewModels.Subscription

Public Interface ISubscriptionSettingsManager
    Function GetDefaultSettings() As Task(Of SubscriptionSettingsGetViewModel)
    Function GetSettings(subscriptionId As Integer) As Task(Of SubscriptionSettingsGetViewModel)
    Function GetSetting(name As String, subscriptionId As Integer) As Task(Of SettingGetViewModel)
    Function SaveSettings(subscriptionId As Integer, settings As SubscriptionSettingsGetViewModel) As Task(Of Boolean)
    ''' <summary>
    ''' Unlike SaveSettings, no separate subscription id is passed; the update model is the only
    ''' input.
    ''' </summary>
    Function SaveSetting(setting As SubscriptionSettingsUpdateViewModel) As Task(Of Boolean)
End Interface
