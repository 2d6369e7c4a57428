/*
 * One setting as a key and value, marked [Serializable] for runtime serializers.
 */
using System;

namespace MelreTor.ViewModels.Setting
{
    [Serializable]
    public class SettingGetViewModel
    {
        public string Key { get; set; }
        public string Value { get; set; }
    }
}
