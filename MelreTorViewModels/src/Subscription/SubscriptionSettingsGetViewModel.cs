/*
 * All settings of one subscription; this type and SettingGetViewModel are both [Serializable], so
 * a runtime serializer such as BinaryFormatter can walk the whole graph.
 */
using MelreTor.ViewModels.Setting;
using System;
using System.Collections.Generic;

namespace MelreTor.ViewModels.Subscription
{
    [Serializable]
    public class SubscriptionSettingsGetViewModel
    {
        public int SubscriptionId { get; set; }
        public List<SettingGetViewModel> Settings { get; set; }

    }
}
