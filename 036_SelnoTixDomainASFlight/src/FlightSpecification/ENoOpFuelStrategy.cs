/*
 * Fuel strategy that leaves the tanks as they are.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public class ENoOpFuelStrategy : EFuelStrategy
    {
        public ENoOpFuelStrategy()
        {
            Name = "NoOp";
        }

        public ENoOpFuelStrategy(EFlightSpecification flightSpec) : base(flightSpec)
        {
            Name = "NoOp";
        }

        public override bool RecalculateFuel()
        {
            // Reports success without reading the specification, so it also works when the
            // specification is null.
            return true;
        }
    }
}
