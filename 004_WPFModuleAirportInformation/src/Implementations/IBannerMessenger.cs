namespace WPFModule.AirportInformation.Implementations
{
    using SelnoTix.FlightPlanningViewBaseClasses;
    using CErrorController;

    /// <summary>
    /// 
    /// </summary>
    public interface IBannerMessenger
    {
        #region "PROPERTIES"
        /// <summary>
        /// 
        /// </summary>
        BannerViewModel Banner { get; }

        #endregion "PROPERTIES"

        #region "PUBLIC METHODS"
        /// <summary>
        /// 
        /// </summary>
        /// <param name="errorLevel"></param>
        /// <param name="message"></param>
        void NotifyErrorFeedback(CInfoErrorController.ErrorLevel errorLevel, string message);

        /// <summary>
        /// 
        /// </summary>
        /// <param name="airportIdentifier"></param>
        void NotifyNoAirportFound(string airportIdentifier);

        /// <summary>
        /// 
        /// </summary>
        /// <param name="airportIdentifier"></param>
        void NotifyAirportLoaded(string airportIdentifier);

        /// <summary>
        /// 
        /// </summary>
        /// <param name="airportIdentifier"></param>
        void NotifyAirportSaved(string airportIdentifier);
        #endregion "PUBLIC METHODS"
    }
}
