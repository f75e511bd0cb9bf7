using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;

namespace SelnoTix.Domain.ASFlight.Entity.PPSEXE
{
	/// <summary>
	/// Loaded adequate airport data for the filing plan.
	/// </summary>
	public class AdequateAirport : Airport, IAdequateAirport
    {
    }
}
