namespace SelnoTix.Domain.RouteGeneration.Entities
{
	/// <summary>
	/// None is 0, so a default or unset field means no special handling. Values follow declaration
	/// order, so append new reasons only at the end.
	/// </summary>
	public enum SpecialHandlingReason
	{
		None,
		ALTRV, //altitude reservation flight
		ATFMX, //air traffic flow management exemption required
		FFR, // fire fighting aircraft operating in direct support of firefighting activities
		FLTCK,// flight check for navigational aid
		HAZMAT, // Hazardous Materials
		HEAD,// the presence of a person aboard the aircraft who may be a target for attack
		HOSP, // humanitarian support flight
		HUM, // humanitarian mission
		MARSA, // a formation flight operation in which the separation and navigation responsibility for all or portion of the flight has been delegated to the flight leader, the flight leader has been designated by the appropriate authority as a "flight leader" and the operation has been approved by the appropriate authority
		MEDEVAC, // medical evacuation
		NONRVSM, // the flight does not have approval to operate in RVSM airspace and has not filled the appropriate "State specific" data in Item 18.
		SAR, // search and rescue
		STATE // a State/military flight performing police, customs or similar duties
	}
}
