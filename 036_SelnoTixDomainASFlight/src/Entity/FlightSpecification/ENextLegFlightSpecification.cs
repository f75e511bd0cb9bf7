/*
 * Abstract contract for next-leg data: fuel figures for the next leg's destination, the raw data
 * lines, and a format tag that each subclass fixes.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    using System.Collections.Generic;

    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Utility.ASUnits.ASMass;

    public abstract class ENextLegFlightSpecification : IENextLegFlightSpecification
    {
        public abstract ASMass NextLegDestActFuel { get; set; }

        public abstract ASMass NextLegDestMinReqFuel { get; set; }

        public abstract NextLegDataFormat NextLegDataFormat { get; }

        public abstract List<string> NextLegData { get; set; }
    }
}
