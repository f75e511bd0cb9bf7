using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Pressure;
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Interface describing an aircraft descend profile
	/// </summary>
	public interface IEAircraftDescendProfile : IEAircraftProfile
	{
		/// <summary>
		/// Method for getting the performance data after a specific flight level was left
		/// </summary>
		IEDescendPerformance GetPerformanceData(ASISAPoint point);

		/// <summary>
		/// Method for getting the performance data after a specific flight level was left at a specific weight
		/// </summary>
        /// <param name="weight">The weight of the aircraft</param>
        /// <param name="point">ISAPoint</param> 
		/// <returns>The performance data</returns>
		IEDescendPerformance GetPerformanceData(ASMass weight, ASISAPoint point);

		/// <summary>
		/// Method for getting the maximum flight level for a specific weight
		/// </summary>
        /// <param name="weight">The weight of the aircraft</param> 
		/// <returns>The maximum flight level</returns>
		ASFlightLevel GetMaxDefinedFlightLevel(ASMass weight);
	}
}
