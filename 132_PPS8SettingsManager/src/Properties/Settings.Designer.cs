namespace PPS8SettingsManager.Properties
{
    /// <summary>
    /// The program's settings: messages and defaults (application), and which feature groups the
    /// user keeps expanded (user, saved when the main window unloads).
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
        [global::System.Configuration.DefaultSettingValue("settings saved")]
        public string SETTINGS_SAVED
        {
            get { return (string)this["SETTINGS_SAVED"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("no permission to save the settings to the registry")]
        public string SECURITY_ERROR_CANNOT_SAVE_SETTINGS_TO_REGISTRY
        {
            get { return (string)this["SECURITY_ERROR_CANNOT_SAVE_SETTINGS_TO_REGISTRY"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("the settings could not be saved to the registry")]
        public string UNRECOGNIZED_ERROR_SAVING_SETTINGS_TO_REGISTRY
        {
            get { return (string)this["UNRECOGNIZED_ERROR_SAVING_SETTINGS_TO_REGISTRY"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("the settings page could not be opened")]
        public string FailedToOpenSettings
        {
            get { return (string)this["FailedToOpenSettings"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("http://127.0.0.1:8740/GroupDownload")]
        public string GroupDownloadDefaultBaseURL
        {
            get { return (string)this["GroupDownloadDefaultBaseURL"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("RouteNumber;RouteName;RouteDistance;RouteTime;RouteAircraftFuel;RouteTotalCost;FlightLevel;LastUsedDate")]
        public string AvailableRouteViewColumns
        {
            get { return (string)this["AvailableRouteViewColumns"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("5")]
        public int DefaultContingencyFuelDepDest
        {
            get { return (int)this["DefaultContingencyFuelDepDest"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("3")]
        public int DefaultContingencyFuelDepDestIfERAEnabled
        {
            get { return (int)this["DefaultContingencyFuelDepDestIfERAEnabled"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool DefaultIsERAAirportRequired
        {
            get { return (bool)this["DefaultIsERAAirportRequired"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("5")]
        public int DefaultContingencyFuelDESTALTN
        {
            get { return (int)this["DefaultContingencyFuelDESTALTN"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("5")]
        public int DefaultRCFFuelDPDest
        {
            get { return (int)this["DefaultRCFFuelDPDest"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("5")]
        public int DefaultRCFFuelDepRCFDest2
        {
            get { return (int)this["DefaultRCFFuelDepRCFDest2"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("3")]
        public int DefaultRCFFuelDepDest2IfERAEnabled
        {
            get { return (int)this["DefaultRCFFuelDepDest2IfERAEnabled"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool DefaultIsRCFERAAirportRequired
        {
            get { return (bool)this["DefaultIsRCFERAAirportRequired"]; }
        }

        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("5")]
        public int DefaultRCFFuelDEST2ALTN
        {
            get { return (int)this["DefaultRCFFuelDEST2ALTN"]; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool IsATCFilingFeaturesExpanded
        {
            get { return (bool)this["IsATCFilingFeaturesExpanded"]; }
            set { this["IsATCFilingFeaturesExpanded"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool IsAdequateAirportFeaturesExpanded
        {
            get { return (bool)this["IsAdequateAirportFeaturesExpanded"]; }
            set { this["IsAdequateAirportFeaturesExpanded"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool IsDataEditorFeaturesExpanded
        {
            get { return (bool)this["IsDataEditorFeaturesExpanded"]; }
            set { this["IsDataEditorFeaturesExpanded"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool IsFlightLogDataAlternateRouteExpanded
        {
            get { return (bool)this["IsFlightLogDataAlternateRouteExpanded"]; }
            set { this["IsFlightLogDataAlternateRouteExpanded"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool IsFlightLogDataMainRouteExpanded
        {
            get { return (bool)this["IsFlightLogDataMainRouteExpanded"]; }
            set { this["IsFlightLogDataMainRouteExpanded"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool IsSidStarApproachFeaturesExpanded
        {
            get { return (bool)this["IsSidStarApproachFeaturesExpanded"]; }
            set { this["IsSidStarApproachFeaturesExpanded"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool IsPPS8UIFeaturesExpanded
        {
            get { return (bool)this["IsPPS8UIFeaturesExpanded"]; }
            set { this["IsPPS8UIFeaturesExpanded"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool IsPPS8UIFuelFeaturesExpanded
        {
            get { return (bool)this["IsPPS8UIFuelFeaturesExpanded"]; }
            set { this["IsPPS8UIFuelFeaturesExpanded"] = value; }
        }
    }
}
