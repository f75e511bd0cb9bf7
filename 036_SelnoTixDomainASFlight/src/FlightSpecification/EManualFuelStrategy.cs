/*
 * Loads exactly the fuel amount set manually in the flight specification.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public class EManualFuelStrategy : EFuelStrategy
    {
        public EManualFuelStrategy()
        {
            Name = "Manual";
        }

        public EManualFuelStrategy(EFlightSpecification flightSpec) : base(flightSpec)
        {
            Name = "Manual";
        }

        public override bool RecalculateFuel()
        {
            var requiredFuel = FlightSpec.ManualFuel;
            // If the tanks already hold the required total, nothing changes and the method returns
            // true. Otherwise the tanks are emptied and refilled, and the result of AddFuel is
            // returned.
            if (aircraftStructure.FuelTankList.TotalFuelWeight() == requiredFuel)
            {
                return true;
            }
            emptyTanks();

            return (aircraftStructure.FuelTankList.AddFuel(requiredFuel));
        }
    }
}
