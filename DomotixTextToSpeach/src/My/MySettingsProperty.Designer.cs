namespace DomotixTextToSpeach.My
{
    [global::Microsoft.VisualBasic.HideModuleName()]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::Microsoft.VisualBasic.CompilerServices.StandardModuleAttribute()]
    internal sealed class MySettingsProperty
    {
        [global::System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")]
        internal static global::DomotixTextToSpeach.My.MySettings Settings
        {
            get
            {
                return global::DomotixTextToSpeach.My.MySettings.Default;
            }
        }
    }
}
