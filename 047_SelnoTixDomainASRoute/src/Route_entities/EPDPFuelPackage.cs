/*
 * Groups fuel components as settable ASMass values; nothing here checks that the parts add up to
 * the total.
 */
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASRoute.Route_entities
{
    public class EPDPFuelPackage
    {
        public ASMass TaxiFuel { get; set; }
        public ASMass TripFuel { get; set; }
        public ASMass ContingencyFuel { get; set; }
        public ASMass FinalReserveFuel { get; set; }
        public ASMass TotalFuel { get; set; }
        public ASMass BaseLineActualFuel { get; set; }
    }
}
