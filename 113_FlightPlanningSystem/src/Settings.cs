namespace FlightPlanningSystem
{
    /// <summary>
    /// The application settings the shell reads here: offline mode (no web-service call is made while it is on).
    /// </summary>
    internal static class Settings
    {
        public static bool OfflineModeEnabled => ASConfiguration.EApplication.GenericInstance?.ApplicationSettings.OfflineModeEnabled ?? false;
    }
}
