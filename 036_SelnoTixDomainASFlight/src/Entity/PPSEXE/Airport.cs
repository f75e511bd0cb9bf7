namespace SelnoTix.Domain.ASFlight.Entity.PPSEXE
{
    /// <summary>
	/// Base class for Adequate and Etop airports.
	/// </summary>
	public abstract class Airport
	{
        /// <summary>
        /// Airport identifier as loaded.
        /// </summary>
        public string ICAO { get; set; }
    }
}
