namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    /// <summary>
    /// The ways a layout-popup can be closed.
    /// </summary>
    public enum EPopupResult
    {
        /// <summary>
        /// Zero means the popup has not been closed yet.
        /// </summary>
        NotSet = 0,
        Cancelled,
        Confirmed
    }
}
