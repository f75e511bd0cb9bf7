using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces
{
    /// <summary>
    /// Result of a PPS calculation: the flight log and the calculation id it carries.
    /// </summary>
    public interface IPPSEXECalculationOutput
    {
        IFlightLog FlightLog { get; set; }
        Guid CalculationGuid { get; set; }
    }
}
