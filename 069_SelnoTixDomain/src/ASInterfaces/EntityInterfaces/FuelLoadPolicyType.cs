namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Fuel policy decision for controlling the fuel uplift on a flight
	/// </summary>
	public enum FuelLoadPolicyType
	{
		/// <summary>
		/// Calculate the minimum fuel to bring onboard
		/// </summary>
		MinimumRequiredPolicy,

		/// <summary>
		/// Calculate the fuel to bring onboard so the takeoff mass equals 'so many' kilo
		/// </summary>
		TakeoffMassPolicy,

		/// <summary>
		/// Fuel to be brought onboard set manually.
		/// </summary>
		ManuallySpecifiedPolicy,

		/// <summary>
		/// Calculate the fuel to bring onboard so the landing mass equals 'so many' kilo
		/// </summary>
		LandingMassPolicy,

		/// <summary>
		/// Calculate the fuel to bring onboard so the extra fuel at destination equals a 'so many' kilo
		/// </summary>
		ExtraFuelAtDestinationPolicy,
		
		/// <summary>
		/// Members below carry no description; their values follow on implicitly from the
		/// documented ones, so they must stay after them to keep existing codes.
		/// </summary>
		LandingFuelPolicy,
		
		CompanyFuelPolicy,
        
		MaximumCapacityPolicy,
		ALT2 = 8,
		AMC_EXTERNAL = 9,
		Block = 10,
		ByCurrentRampMass = 11,
		ByFixedDensity = 12,
		ByReserve = 13,
		ByTripFuelAndReserve = 14,
		ERA = 15,
		EXTERNAL = 16,
		Fixed_Type_useExtraFuel = 17,
		KEEP = 18,
		MinCost = 19,
		MinTime = 20,
		NONE = 21,
		PerHour = 22,
		PerHourPlus = 23,
		PerHourPlusMin = 24,
		PerMin = 25,
		PerNM = 26,
		PolicyAU = 27,
		RampFuel = 28,
		TLW_PERCENT = 29,
		NextLeg,
		NextLegUnknown,
		TrueFuel,
		Value,
		None = NONE,
		// Names the flight list (111) uses: the policies by their short names, the crew-briefing codes' policies and the
		// predicted fuel of a re-clearance in flight.
		Minimum = MinimumRequiredPolicy,
		TakeOffMass = TakeoffMassPolicy,
		TakeOffWeight = TakeoffMassPolicy,
		Manual = ManuallySpecifiedPolicy,
		LandingMass = LandingMassPolicy,
		ExtraAtDestination = ExtraFuelAtDestinationPolicy,
		LandingFuel = LandingFuelPolicy,
		Company = CompanyFuelPolicy,
		Maximum = MaximumCapacityPolicy,
		Unknown = 34,
		FlightTimePlus = 35,
		AlternateTimePlus = 36,
		TotalFuel = 37,
		RampWeight = 38,
		Predicted = 39,
		// The names of 112's fuel page.
		ManualFuelPolicy = ManuallySpecifiedPolicy,
		MinimumFuelPolicy = MinimumRequiredPolicy,
		ExtraAtDestinationPolicy = ExtraFuelAtDestinationPolicy,
		MaximumFuelPolicy = MaximumCapacityPolicy
    }
}
