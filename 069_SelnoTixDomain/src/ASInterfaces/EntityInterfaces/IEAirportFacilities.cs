/*
 * Groups an airport's custom facilities and instrumentation as read-only views.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEAirportFacilities
    {
		IEAirportCustomFacilities CustomFacilities { get; }

		IEAirportInstrumentation Instrumentation { get; }
    }
}
