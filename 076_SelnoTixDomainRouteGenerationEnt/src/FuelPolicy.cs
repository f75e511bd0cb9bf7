/*
 * Models how the fuel load is chosen. The base FuelPolicy holds company fuel and a minimum gain.
 * Subtypes give a relative deviation, minimum required fuel, maximum fuel up to a limit, or fixed
 * values. ValueFuelPolicy's five subclasses add no members, so only the runtime type tells whether
 * Value means extra fuel, landing fuel, take-off mass, landing mass or actual fuel.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class FuelPolicy : EntityBase
    {
        public Weight CompanyFuel { get; set; }

        public double MinimumGain { get; set; }
    }

    public class RelativeFuelPolicy : FuelPolicy
    {
        public Weight Deviation { get; set; }
    }

    public class MinimumRequiredFuelPolicy : FuelPolicy
    {
    }

    public class MaximumFuelPolicy : FuelPolicy
    {
        public Weight RemainingFuelCapacity { get; set; }

        public Weight UpperLimit { get; set; }
    }

    public class ValueFuelPolicy : FuelPolicy
    {
        public Weight Value { get; set; }
    }

    public class ExtraFuelPolicy : ValueFuelPolicy
    {
    }

    public class LandingFuelPolicy : ValueFuelPolicy
    {
    }

    public class TakeOffMassPolicy : ValueFuelPolicy
    {
    }

    public class LandingMassPolicy : ValueFuelPolicy
    {
    }

    public class ActualFuelPolicy : ValueFuelPolicy
    {
    }
}
