namespace FendeZo.My
{
    [Microsoft.VisualBasic.HideModuleName()]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [Microsoft.VisualBasic.CompilerServices.StandardModule()]
    internal sealed class MySettingsProperty
    {
        [global::System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")]
        internal static global::FendeZo.My.MySettings Settings
        {
            get
            {
                return global::FendeZo.My.MySettings.Default;
            }
        }
    }
}
