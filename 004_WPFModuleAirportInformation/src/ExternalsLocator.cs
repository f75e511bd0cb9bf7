namespace WPFModule.AirportInformation
{
    using WPFModule.AirportInformation.Implementations;

    /// <summary>
    /// ExternalLocator.
    /// </summary>
    internal static class ExternalsLocator
    {
        #region Fields

        /// <summary>
        /// Banner messenger.
        /// </summary>
        internal static IBannerMessenger BannerMessenger;
        #endregion Fields
    }

}
