using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Pressure;
using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
    /// Defines a cruise profile, which are all performance parameters for a single cruise flight level. 
	/// </summary>
	public interface IEAircraftCruiseProfile : IEAircraftProfile
	{
		/// <summary>
		/// Indicates if the cruise flight level is for extended operations
		/// </summary>
		bool IsExtops { get; }

		/// <summary>
		/// Method for getting the maximum flight level for a specific weight
		/// </summary>
        /// <param name="mass">The weight of the aircraft</param> 
		/// <returns>The maximum flight level</returns>
		ASFlightLevel GetMaxDefinedFlightLevel(ASMass mass);

		/// <summary>
		/// Method for getting the performance data for cruise at a specific flight level
		/// </summary>
        /// <param name="isapoint">ISAPoint</param> 
		/// <returns>The performance data</returns>
		IECruisePerformance GetPerformanceData(ASISAPoint isapoint);

		/// <summary>
		/// Method for getting the performance data for cruise at a specific flight level and for a specific weight
		/// </summary>
        /// <param name="mass">The weight to use for the calculation</param>
        /// <param name="isapoint">ISAPoint</param>
		/// <returns>The performance data.</returns>
		IECruisePerformance GetPerformanceData(ASMass mass, ASISAPoint isapoint);

        /// <summary>
        /// Represents an object holding weight limitations for a cruise profile.
        /// </summary>
        IEWeightLimitationList WeightLimits { get; }

        /// <summary>
        /// Position of this cruise profile among the profiles; settable so the list can reorder
        /// them.
        /// </summary>
        int Index 
        {
            get; set; 
        }
	}
}
