/*
 * Holds standard masses per passenger category and for luggage, and returns one for a PaxTypes
 * value.
 */
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEWeightParameters
    {
        ASMass Adult { get; set; }
        ASMass Child { get; set; }
        ASMass Female { get; set; }
        ASMass Infant { get; set; }
        ASMass Male { get; set; }
        ASMass StandardLuggage { get; set; }

        ASMass GetPaxWeight(PaxTypes paxType);
    }
}
