namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Mode values matching the Mass and Balance 
	/// 'Target progress' setting for the Area
	/// </summary>
	public enum FlightProgressMode : int
	{
		/// <summary>
		/// Waiting to be given permission to taxi to the runway.
		/// </summary>
		Ramp,

		/// <summary>
		/// Taxiing to runway, waiting for permission to takeoff.
		/// </summary>
		Takeoff,

		/// <summary>
		/// Climbing on flight plan.
		/// </summary>
		Climb,

		/// <summary>
		/// Climbing on solutions.
		/// </summary>
		ClimbDivert,

		/// <summary>
		/// Cruising on flight plan.
		/// </summary>
		Cruise,

		/// <summary>
		/// Cruising on solutions.
		/// </summary>
		CruiseDivert,

		/// <summary>
		/// Cruising on flight plan, but between limitations.
		/// </summary>
		CruiseClimb,

		/// <summary>
		/// Descending after cruise on flight plan, but between limitations.
		/// </summary>
		CruiseDescend,

		/// <summary>
		/// Descending on flight plan.
		/// </summary>
		Descend,

		/// <summary>
		/// Descending on solutions.
		/// </summary>
		DescendDivert,

		/// <summary>
		/// Landing on flight plan.
		/// </summary>
		Landing,

		/// <summary>
		/// Landing on solutions.
		/// </summary>
		LandingDivert,

		/// <summary>
		/// Holding at the destination, during request for ATC or to resolve delays.
		/// </summary>
		Holding,

		/// <summary>
		/// Taxiing to ramp, after landing at the destination.
		/// </summary>
		OnBlock,
		None = 14,
	}
}
