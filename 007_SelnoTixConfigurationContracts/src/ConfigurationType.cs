/*
 * Holds the string keys that name each kind of stored configuration.
 */
namespace SelnoTix.Configuration.Contracts
{
    /// <summary>
    /// The keys are static readonly rather than const, so they are read at run time and cannot
    /// appear in switch case labels or attribute arguments.
    /// </summary>
    public static class ConfigurationType
    {
        /// <summary>
        /// Unlike the other keys, this value keeps the Contract suffix of its class name, so it
        /// cannot be derived by the same rule as the rest.
        /// </summary>
        public static readonly string AirportWatchConstraint = "AirportWatchConstraintContract";
        public static readonly string AirportWatchSettings = "AirportWatchSettings";
        public static readonly string FlightWatchSettings = "FlightWatchSettings";
        public static readonly string PrinterSetting = "PrinterSetting";
        public static readonly string ScheduledFlightPlanningSetting = "ScheduledFlightPlanningSetting";
        public static readonly string SuitabilityRunwayException = "SuitabilityRunwayException";
        public static readonly string SuitabilityDefault = "SuitabilityDefault";
    }
}
