/*
 * Sends user feedback for one scope to the shared error controller. Each method formats a
 * localized message, where one is used, with the airport identifier and posts it tagged with the
 * scope id given at construction. The same constructor builds a banner view model for that scope,
 * so messages and banner share one id. With the parameterless constructor the id stays Guid.Empty
 * and Banner stays null.
 */
namespace WPFModule.AirportInformation.Implementations
{
    using SelnoTix.FlightPlanningViewBaseClasses;
    using CErrorController;
    using System;

    /// <summary>
    /// 
    /// </summary>
    public class BannerMessenger : IBannerMessenger
    {
        #region "FIELDS"
        /// <summary>
        /// Scope id attached to every message sent from this instance.
        /// </summary>
        private Guid _scopeId;
        #endregion "FIELDS"

        #region "PROPERTIES"
        /// <summary>
        /// 
        /// </summary>
        public BannerViewModel Banner { get; private set; }

        #endregion "PROPERTIES"

        #region "CONSTRUCTOR"
        /// <summary>
        /// 
        /// </summary>
        /// <param name="scopeId"></param>
        public BannerMessenger(Guid scopeId)
        {
            this._scopeId = scopeId;
            // The banner is built with the same scope id that every message below is sent with.
            this.Banner = new BannerViewModel(_scopeId);
        }

        /// <summary>
        /// 
        /// </summary>
        public BannerMessenger()
        {
        }
        #endregion "CONSTRUCTOR"

        #region "PUBLIC METHODS"

        /// <summary>
        /// 
        /// </summary>
        /// <param name="errorLevel"></param>
        /// <param name="message"></param>
        public void NotifyErrorFeedback(CInfoErrorController.ErrorLevel errorLevel, string message)
        {
            // The caller's level and text are passed through unchanged.
            CInfoErrorController.Instance.SendMessage(errorLevel, message, _scopeId);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="airportIdentifier"></param>
        public void NotifyAirportLoaded(string airportIdentifier)
        {
            // Sent at level NONE; the identifier fills the format placeholder of the localized
            // text, and string.Format throws FormatException if that text has a placeholder above
            // {0}.
            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.NONE, string.Format(Resources.LocalizedText.AirportInformationView_AirportLoaded, airportIdentifier), _scopeId);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="airportIdentifier"></param>
        public void NotifyAirportSaved(string airportIdentifier)
        {
            // Same pattern as the loaded message, with the saved text.
            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.NONE, string.Format(Resources.LocalizedText.AirportInformationView_AirportSaved, airportIdentifier), _scopeId);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="airportIdentifier"></param>
        public void NotifyNoAirportFound(string airportIdentifier)
        {
            // A missing airport is still reported at level NONE, not as an error level.
            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.NONE, string.Format(Resources.LocalizedText.AirportInformationView_AirportNotFound, airportIdentifier), _scopeId);
        }
        #endregion "PUBLIC METHODS"
    }
}
