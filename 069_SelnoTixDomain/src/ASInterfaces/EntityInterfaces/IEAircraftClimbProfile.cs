using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Interface describing an aircraft climb profile
	/// </summary>
	public interface IEAircraftClimbProfile : IEAircraftProfile
	{
		/// <summary>
		/// Method for getting the maximum flight level for a specific weight
		/// </summary>
        /// <param name="weight">The weight of the aircraft</param> 
		/// <returns>The maximum flight level</returns>
		ASFlightLevel GetMaxDefinedFlightLevel(ASMass weight);

		/// <summary>
		/// Method for getting the climb performance data after a certain flight level
		/// </summary>
        /// <param name="point">ISA Point</param> 
		/// <returns>The climb data</returns>
		IEAircaftClimbPerformance GetPerformanceData(ASISAPoint point);

		/// <summary>
		/// Method for getting the climb performance after a certain flight level and with a set weight
		/// </summary>
        /// <param name="weight">The weight to use during the calculation</param>
        /// <param name="point">ISAPoint</param> 
		/// <returns>The climb data</returns>
		IEAircaftClimbPerformance GetPerformanceData(ASMass weight, ASISAPoint point);
	}
}
