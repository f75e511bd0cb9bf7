/*
 * Declares integer weather values for a point: ISA, temperature, wind direction, velocity,
 * correction and turbulence.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightMetrologicalData
    {
        int ISA { get; set; }
        int Temperature { get; set; }
        int WindDirection { get; set; }
        int WindVelocity { get; set; }
        int WindCorrection { get; set; }
        int Turbulence { get; set; }
    }
}
