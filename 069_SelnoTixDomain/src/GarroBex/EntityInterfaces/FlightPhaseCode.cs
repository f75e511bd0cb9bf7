namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// The coded value of a FlightPhase.
	/// </summary>
	public enum FlightPhaseCode
	{
		/// <summary>
		/// Coded flight phases; implicit values from 0 follow declaration order, so inserting a
		/// member shifts every later code.
		/// </summary>
		RampPhase,
		TakeOffPhase,
		ClimbPhase,
		CruisePhase,
		CruiseClimbPhase,
		CruiseDescendPhase,
		DescendPhase,
		Holding,
		LandingPhase,
		OnBlockPhase,
	}
}
