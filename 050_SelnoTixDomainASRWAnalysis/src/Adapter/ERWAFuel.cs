/*
 * Plain settable carrier for the fuel masses that ERWARequest.Fuel passes into a runway analysis;
 * it holds no logic and no checks between its values.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASRWAnalysis.Adapter
{
    public class ERWAFuel : IERWAFuel
    {
        public ASMass TripFuel { get; set; }

        public ASMass TaxiFuel { get; set; }

        public ASMass MinimumRequiredFuel { get; set; }

        public ASMass AircraftActualFuelLimit { get; set; }

        public ASMass AircraftActualFuel { get; set; }
    }
}
