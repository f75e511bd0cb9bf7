/*
 * Holds the standard mass of each passenger type and of standard luggage. GetPaxWeight maps a type
 * to its property, with Default and Adult both answered by Adult, and any other value raising
 * NotSupportedException.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using System;

namespace SelnoTix.Domain.Aircraft
{
    public class EStructureWeightParameters : IEWeightParameters
    {
        public ASMass Male { get; set; }
        public ASMass Female { get; set; }
        public ASMass Child { get; set; }
        public ASMass Infant { get; set; }
        public ASMass Adult { get; set; }
        public ASMass StandardLuggage { get; set; }

        public ASMass GetPaxWeight(PaxTypes paxType)
        {
            if(paxType == PaxTypes.Default || paxType == PaxTypes.Adult)
            { return Adult; }
            if (paxType == PaxTypes.Male)
            { return Male; }
            if (paxType == PaxTypes.Female)
            { return Female; }
            if (paxType == PaxTypes.Child)
            { return Child; }
            if (paxType == PaxTypes.Infant)
            { return Infant; }
            else { throw new NotSupportedException("Unknown pax type!"); }
        }
    }
}
