/*
 * Maps an adapter kind to a new calculator adapter: the PPS kind yields a
 * PPSFlightCalculatorAdapter built with the requested calculation type and two fixed flags, and
 * any other kind throws.
 */
using System;

using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Utility.ASErrorHandling;


namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    public class EFlightCalculatorAdaptorFactory
    {
        public static IFlightCalculatorAdapter
            GetAdapter(FlightCalculatorAdapterType type,
                        EFlightCalculationType flightCalculationType)
        {
            switch (type)
            {
                case FlightCalculatorAdapterType.PPSFlightCalculatorAdapter:
                    return new PPSFlightCalculatorAdapter(flightCalculationType, false, true);
                default:
                // Unknown kinds fail with an error-severity exception instead of returning null.
                throw new ASFlightException(new NotImplementedException(Strings.ERR_ADAPTER_NOT_IMPLEMENTED),
                    SeverityLevel.Error);
            }
            
        }
    }
}
