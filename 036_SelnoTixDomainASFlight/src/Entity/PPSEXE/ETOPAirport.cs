using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;

namespace SelnoTix.Domain.ASFlight.Entity.PPSEXE
{
	/// <summary>
	/// Loaded ETOP airport data with opening and closing times for a filing plan.
	/// </summary>
    public class ETOPAirport : Airport, IETOPAirport
    {
        /// <summary>
        /// Opening and closing times are kept as loaded strings, without parsing.
        /// </summary>
        public string Open { get; set; }
        public string Close { get; set; }
    }
}
