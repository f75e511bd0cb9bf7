using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Describes the ATC info for an aircraft
	/// </summary>
	public interface IEAircraftATCInfo
	{
		/// <summary>
		/// Number of people on board
		/// </summary>
		string Capacity { get; set; }

		/// <summary>
		/// The color of the aircraft
		/// </summary>
		string ColorAndMarkings { get; set; }

		/// <summary>
		/// Cover?
		/// </summary>
		bool Cover { get; set; }

		/// <summary>
		/// The color of the dinghies in the aircraft
		/// </summary>
		string DinghyColor { get; set; }

		/// <summary>
		/// Emergency Radio
		/// </summary>
		string EmergencyRadio { get; set; }

		/// <summary>
        /// Gets or sets the aircraft equipment (CICAO7 Item 10 )
		/// </summary>
		string Equipment { get; set; }

		/// <summary>
		/// FAA Flight Plans require an Item18 (FAAEQ) type. This stores that value.
		/// </summary>
		string FAAEquipment { get; set; }

		/// <summary>
		/// FAA specific remarks for the flight plan
		/// </summary>
		List<string> FAARemarks { get; set; }

		/// <summary>
		/// ATC identification of the aircraft.
		/// </summary>
		string Ident { get; set; }

		/// <summary>
		/// Jackets
		/// </summary>
		string Jackets { get; set; }

		/// <summary>
		/// Number of dinghies on airship
		/// </summary>
		string NumberOfDinggues { get; set; }

		/// <summary>
		/// Other Aircraft information
		/// </summary>
		List<IEATCOtherInfo> OtherInfo { get; set; }

		/// <summary>
		/// Remarks
		/// </summary>
		string Remarks { get; set; }

        /// <summary>
        /// Flight rules code.
        /// </summary>
        string Rules { get; set; }

		/// <summary>
		/// SSR transponder code, kept as text.
		/// </summary>
		string SSR { get; set; }

		/// <summary>
		/// Survival equipment entry.
		/// </summary>
		string Survival { get; set; }

		/// <summary>
		/// The type of Aircraft
		/// </summary>
		string TypeOfAircraft { get; set; }

        /// <summary>
        /// Type of flight
        /// </summary>
        IEATCTypeOfFlight DefaultTypeOfFlight { get; set; }

        /// <summary>
        /// The Wake Turbulence Category
        /// </summary>
        string WakeTurbulenceCategory { get; set; }
	}
}
