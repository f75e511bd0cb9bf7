using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Interface describing an aircraft type
	/// </summary>
    public interface IEAircraftType
    {
		/// <summary>
		/// ICAO type designator.
		/// </summary>
		string ICAOId { get; set; }

		/// <summary>
		/// Method for calculating the taxi fuel based on the taxi time
		/// </summary>
		/// <param name="taxiTime">The time it takes to taxi</param>
		/// <returns>ASMass value with the fuel burn</returns>
		ASMass CalculateTaxiFuel(ASTime taxiTime);

	    /// <summary>
	    /// Gets or sets the company fuel amount for the aircraft type
	    /// </summary>
	    ASMass CompanyFuel { get; set; }

		/// <summary>
		/// The unit used for the weight calculations
		/// </summary>
		IMassUnit WeightUnit { get; set; }

			/// <summary>
		/// IATA specific name for the engine. Used in CFMU interface.
		/// </summary>
		string EngineName { get; set; }

		/// <summary>
		/// Gets or sets the Empty Wet Mass.
		/// </summary>
		ASMass EmptyWetMass { get; set; }

	    /// <summary>
	    /// The maximum landing mass
	    /// </summary>
		ASMass MaxLandingMass { get; set; }

		/// <summary>
		/// The maximum ramp mass
		/// </summary>
		ASMass MaxRampMass { get; set; }

		/// <summary>
		/// The maximum takeoff mass
		/// </summary>
		ASMass MaxTakeOffMass { get; set; }

	    /// <summary>
	    /// Gets or sets the Maximum Zero Fuel Mass.
	    /// </summary>
	    ASMass MaxZeroFuelMass { get; set; }

		/// <summary>
		/// Gets or sets the taxi fuel burn per minute variable.
		/// </summary>
		ASMass TaxiBurnRatePerMin { get; set; }

		/// <summary>
		/// The maximum flight level
		/// </summary>
		ASFlightLevel MaxFlightLevel { get; set; }

		/// <summary>
		/// The minium runway length
		/// </summary>
		ASLength MinRunwayLength { get; set; }

		/// <summary>
		/// The aircraft model
		/// </summary>
		string Model { get; set; }

		/// <summary>
		/// Holding rules for this aircraft type.
		/// </summary>
		AircraftHoldingRules HoldingRule { get; set; }

		/// <summary>
		/// Gets or sets the aircraft fuel type.
		/// </summary>
		AircraftFuelType FuelType { get; set; }

		/// <summary>
		/// Gets or sets the oxygen pax hours.
		/// </summary>
		double OxygenPaxHours { get; set; }

		/// <summary>
		/// Gets or sets the minimum airport OAT.
		/// </summary>
		short MinOAT { get; set; }

		/// <summary>
		/// Gets or sets the minimum limit OAT.
		/// </summary>
		short LimitOAT { get; set; }

	    /// <summary>
	    /// Gets or sets the envelope
	    /// </summary>
	    IEAircraftEnvelope Envelope { get; set; }
	}
}
