/*
 * Codes the phases of a flight. The first ten members take implicit values, running from RampPhase
 * 0 to OnBlockPhase 9. The explicit values then continue without a gap from ACCELERATE 10 to
 * Unknown 27.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// The coded value of a FlightPhase.
	/// </summary>
	public enum FlightPhaseCode
	{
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
		ACCELERATE = 10,
		APPROACH = 11,
		Climb_TO_Cruise = 12,
		DECELERATE = 13,
		DIRECTTO = 14,
		DIVERT = 15,
		Go_Around = 16,
		InitialDescent = 17,
		Initial_Climb_TO = 18,
		Initial_Climb_TO_Climb2 = 19,
		Initial_Climb_TT = 20,
		NA = 21,
		Parking = 22,
		PreDeparture = 23,
		TOPOFDESCENT = 24,
		Taxiing = 25,
		TouchAndGo = 26,
		Unknown = 27,
		/// <summary>
		/// TakeoffPhase is an alias: it shares value 1 with TakeOffPhase and is not a separate
		/// phase.
		/// </summary>
		TakeoffPhase = TakeOffPhase,
	}
}
