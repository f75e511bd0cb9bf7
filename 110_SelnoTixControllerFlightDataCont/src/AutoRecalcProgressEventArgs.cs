namespace SelnoTix.Controller.FlightDataController
{
    // The event argument class that contains the recalculate progress information.
    public class AutoRecalcProgressEventArgs
    {
        #region Constructors
        /// <summary>
        /// Both values are stored as given, with no null or empty check, so handlers must cope with
        /// a missing flight id or message.
        /// </summary>
        public AutoRecalcProgressEventArgs(string flightId, string message)
        {
            FlightId = flightId;
            Message = message;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Properties have public setters, so any handler can overwrite values seen by later
        /// handlers.
        /// </summary>
        public string FlightId { get; set; }
        public string Message { get; set; }

        #endregion
    }
}
