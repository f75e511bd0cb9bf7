namespace UploadDocuments
{
    /// <summary>
    /// The application settings the module reads: offline mode is the shell's setting (no web-service call is made
    /// while it is on); before the application has started there are no settings and the module is online.
    /// </summary>
    internal static class Settings
    {
        public static bool OfflineModeEnabled => ASConfiguration.EApplication.GenericInstance?.ApplicationSettings.OfflineModeEnabled ?? false;
    }
}
