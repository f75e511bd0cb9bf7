/*
 * Fills the aircraft to the maximum fuel capacity of its current structure configuration.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public class EMaxFuelStrategy : EFuelStrategy
    {
        public EMaxFuelStrategy()
        {
            Name = "MaxFuel";
        }

        public EMaxFuelStrategy(EFlightSpecification flightSpec) : base(flightSpec)
        {
            Name = "MaxFuel";
        }

        public override bool RecalculateFuel()
        {
            // The capacity comes from the current configuration's structure specification. If the
            // tanks already hold that total, the method returns true without touching them;
            // otherwise it empties and refills them.
            var requiredFuel = aircraftStateCurrentConfiguration.StructureSpecification.MaximumFuelCapacity();
            if (aircraftStructure.FuelTankList.TotalFuelWeight() == requiredFuel)
            {
                return true;
            }
            emptyTanks();

            return (aircraftStructure.FuelTankList.AddFuel(requiredFuel));
        }
    }
}
