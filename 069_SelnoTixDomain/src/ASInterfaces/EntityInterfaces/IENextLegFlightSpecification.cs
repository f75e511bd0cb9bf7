/*
 * Carries next-leg data: the minimum required and actual destination fuel masses, raw data lines,
 * and the read-only format of those lines.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IENextLegFlightSpecification
    {
        ASMass NextLegDestMinReqFuel { get; set; }
        ASMass NextLegDestActFuel { get; set; }
        List<string> NextLegData { get; set; }
        NextLegDataFormat NextLegDataFormat { get; }
    }
}
