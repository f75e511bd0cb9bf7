namespace SelnoTix.FlightPlanning
{
    /// <summary>
    /// Type of flights. TypeOfFlight, that is used in export to OFP, is derived from this values.
    /// </summary>
    public enum LoadTypes
    {
        /// <summary>
        /// Zero is Pax, so an unset load type means passengers.
        /// </summary>
        Pax = 0,
        Load,
        Combined
    }
}
