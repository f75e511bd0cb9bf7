/*
 * Holds the result of a descent as its duration, the fuel mass used and the distance covered; it
 * contains no logic, and its values are set after construction.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.Aircraft
{
    public class EDescendPerformance : IEDescendPerformance
    {
        public ASTime DescendTime { get; set; }

        public ASMass DescendFuel { get; set; }

        public ASLength DistanceCovered { get; set; }

        #region Constructors

        public EDescendPerformance()
        {
        }

        #endregion
    }
}
