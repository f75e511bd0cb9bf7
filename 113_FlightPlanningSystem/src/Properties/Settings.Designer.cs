namespace FlightPlanningSystem.Properties
{
    /// <summary>
    /// The program's settings: the log folder (%ApplicationName% stands for the program's name).
    /// </summary>
    [global::System.Configuration.SettingsProvider(typeof(global::System.Configuration.LocalFileSettingsProvider))]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("%temp%\\SELNOTIX\\PPS8\\%ApplicationName%")]
        public string LogFilePath
        {
            get { return (string)this["LogFilePath"]; }
        }
    }
}
