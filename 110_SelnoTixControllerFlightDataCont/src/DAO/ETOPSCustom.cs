namespace SelnoTix.Controller.FlightDataController.DAO
{
    /// <summary>
    /// Storage class for the ETOPS Custom information
    /// </summary>
    public class ETOPSCustom
    {
        /// <summary>
        /// Whether the custom ETOPS value is shown.
        /// </summary>
        public bool Show { get; set; }
        /// <summary>
        /// Custom ETOPS distance in nautical miles.
        /// </summary>
        public int NauticalMiles { get; set; }
    }
}
