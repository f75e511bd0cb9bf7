namespace SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider
{
    /// <summary>
    /// Result of asking the server whether the settings changed. CheckFailed is zero, so an unset
    /// or default value reads as a failed check.
    /// </summary>
    public enum UpdateCheckResult
    {
        /// <summary>
        /// we could not check if an update exists
        /// </summary>
        CheckFailed,
        /// <summary>
        /// we checked at our server and received a result "UpdatedSettingsAvailable" 
        ///                          * Classic will now check selnotix.webapiclient.settings.update    
        /// </summary>
        UpdateInitiated,
        /// <summary>
        /// we checked at our server and received a result "SettingsStillValid"
        /// * Classic will now go ahead as normal, using last successful selnotix.webapiclient.settings
        /// </summary>
        SettingsStillValid
    }

}
