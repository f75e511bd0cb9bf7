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
    }
}
