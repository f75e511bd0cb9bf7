using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Describes descend performance parameters.
    /// </summary>
    public interface IEDescendPerformance
    {
        /// <summary>
        /// The total time it takes to fly from one level to another
        /// </summary>
        ASTime DescendTime { get; set; }

        /// <summary>
        /// The fuel burnt during the descend state.
        /// </summary>
        ASMass DescendFuel { get; set; }

        /// <summary>
        /// The distance covered during the descend state.
        /// </summary>
        ASLength DistanceCovered { get; set; }
    }
}
