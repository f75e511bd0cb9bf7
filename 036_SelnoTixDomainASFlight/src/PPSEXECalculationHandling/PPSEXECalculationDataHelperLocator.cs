/*
 * Holds one process-wide data helper in a settable static property, which starts out null.
 */
namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    using Domain.ASFlight.PPSEXECalculationHandling.Interfaces;

    public class PPSEXECalculationDataHelperLocator
    {
        public static IPPSEXECalculationDataHelper PPSEXECalculationDataHelper { get; set; }
    }
}
