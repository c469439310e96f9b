namespace DomotixTextToSpeach.My
{
    // The module's settings class, which My.Settings hands out; the module keeps no setting in it.
    internal sealed partial class MySettings : global::System.Configuration.ApplicationSettingsBase
    {
        private static MySettings defaultInstance = (MySettings)Synchronized(new MySettings());

        public static MySettings Default
        {
            get { return defaultInstance; }
        }
    }
}
