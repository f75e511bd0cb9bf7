/*
 * Loads the specification's ActualFuel amount into the tanks.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public class EMinimumRequiredFuelStrategy : EFuelStrategy
    {
        public EMinimumRequiredFuelStrategy()
        {
            Name = "MinimumRequired";
        }

        public EMinimumRequiredFuelStrategy(EFlightSpecification flightSpec) : base(flightSpec)
        {
            Name = "MinimumRequired";
        }

        public override bool RecalculateFuel()
        {
            // When the current total already equals ActualFuel, nothing changes. Otherwise the
            // tanks are emptied, and the method returns whether AddFuel succeeded.
            var requiredFuel = FlightSpec.ActualFuel;
            if (aircraftStructure.FuelTankList.TotalFuelWeight() == requiredFuel)
            {
                return true;
            }
            emptyTanks();

            return (aircraftStructure.FuelTankList.AddFuel(requiredFuel));
        }
    }
}
