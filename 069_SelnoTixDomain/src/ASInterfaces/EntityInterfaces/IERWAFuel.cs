/*
 * Groups the fuel masses that IERWARequest carries in its Fuel property: trip, taxi, minimum
 * required, actual fuel and its limit.
 */
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERWAFuel
    {
        ASMass TripFuel { get; set; }
        ASMass TaxiFuel { get; set; }
        ASMass MinimumRequiredFuel { get; set; }
        ASMass AircraftActualFuelLimit { get; set; }
        ASMass AircraftActualFuel { get; set; }
    }
}
