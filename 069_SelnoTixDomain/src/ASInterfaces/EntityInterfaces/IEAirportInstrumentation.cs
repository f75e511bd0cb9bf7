/*
 * Exposes one read-only flag, withIFR, for an airport's instrumentation.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEAirportInstrumentation
    {
		bool withIFR { get; }
    }
}
