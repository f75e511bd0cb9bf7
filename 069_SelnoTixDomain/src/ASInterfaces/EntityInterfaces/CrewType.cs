namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Indicates the type of crew.
	/// Valid values are:
	/// Pilot = 1,
	///	FirstOfficer = 2,
	///	CabinAttendant = 3,
	///	ACM = 4,
	///	Catering = 5,
	///	Other = 6
	/// </summary>
	public enum CrewType
	{
		#region Crew type 
		/// <summary>
		/// A pilot
		/// </summary>
		Pilot = 1,
		/// <summary>
		/// A first office
		/// </summary>
		FirstOfficer = 2,
		/// <summary>
		/// A member of the cabin crew
		/// </summary>
		CabinAttendant = 3,
		/// <summary>
		/// An AirCraft Maintanance Technician
		/// </summary>
		ACM = 4,
		/// <summary>
		/// A member of the catering crew
		/// </summary>
		Catering = 5,
		/// <summary>
		/// Other crew
		/// </summary>
		Other = 6,
		/// <summary>
		/// A placeholder crew member
		/// </summary>
		Dummy = 7,
		#endregion
		Captain = 7,
		Cockpit = 8,
		SeniorCabin = 9,
		Trainee = 10,
		// 112's crew page
		PAYLOAD_SPECIALIST = 11,
		SYSTEM_OPERATOR = 12,
		CBN = CabinAttendant,
		PIC = Pilot,
		CP = Pilot,
		FO = FirstOfficer,
		// 112's crew page names.
		PILOT = Pilot,
		CABIN_ATTENDANT = CabinAttendant,
		CrewAttendant = CabinAttendant,
		AdditionalCrewMember = ACM
	}
}
