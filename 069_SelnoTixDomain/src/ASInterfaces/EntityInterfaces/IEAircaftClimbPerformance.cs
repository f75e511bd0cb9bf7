using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Describes aircraft climb performance
	/// </summary>
	public interface IEAircaftClimbPerformance
	{
		/// <summary>
		/// The climb fuel
		/// </summary>
		ASMass ClimbFuel { get; set; }

		/// <summary>
		/// The distance covered
		/// </summary>
		ASLength DistanceCovered { get; set; }

		/// <summary>
		/// The time it takes to climb to climb level
		/// </summary>
		ASTime ClimbTime { get; set; }

        /// <summary>
        /// Redeclared so implementers give their own text form of the climb figures.
        /// </summary>
        string ToString();
	}
}
