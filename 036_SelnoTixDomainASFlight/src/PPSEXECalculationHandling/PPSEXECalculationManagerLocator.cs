/*
 * Holds one process-wide calculation manager in a settable static property, which is null until
 * assigned.
 */
namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    using Domain.ASFlight.PPSEXECalculationHandling.Interfaces;

    public static class PPSEXECalculationManagerLocator
    {
        public static IPPSEXECalculationManager PPSEXECalculationManager { get; set; }
    }
}
