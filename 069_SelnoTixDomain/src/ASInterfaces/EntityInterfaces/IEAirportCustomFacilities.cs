/*
 * Exposes one read-only flag saying whether the airport is an airport of entry.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEAirportCustomFacilities
    {
		bool IsAirPortOfEntry { get; }
    }
}
