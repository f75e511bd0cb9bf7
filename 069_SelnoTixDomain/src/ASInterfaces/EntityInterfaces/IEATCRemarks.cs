using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Interface describing Remarks for AIP Supplements
	/// </summary>
	public interface IEATCRemarks
	{
		/// <summary>
        /// ATC Remark
        /// </summary>
		String ATCRemark { get; }
		
        /// <summary>
        /// Type of Flight
        /// </summary>
		String TypeOfFlight { get; }

        /// <summary>
        /// The departure airport IATA identifier
        /// </summary>
		String DepartureAirportIdentifier { get; }

        /// <summary>
        /// The dest airport IATA identifier
        /// </summary>
		String DestinationAirportIdentifier { get; }

        /// <summary>
        /// Flight number the remark applies to.
        /// </summary>
        String FltNumber { get; }
		
        /// <summary>
        /// Returns the Spooling Date
        /// </summary>
		DateTime? FromTime { get; }

		/// <summary>
        /// FIRs
        /// </summary>
		List<IEAirspace> OverFIR { get; }

        /// <summary>
        /// FIRs the flight flies into, kept apart from OverFIR.
        /// </summary>
        List<IEAirspace> ToFIR { get; }
		
        /// <summary>
        /// Expiry Date
        /// </summary>
		DateTime? ToTime { get; }

        /// <summary>
        /// Days of the week the remark applies to.
        /// </summary>
        List<DayOfWeek> Weekdays { get; }

        /// <summary>
        /// Raw marker text; kept as string.
        /// </summary>
        string NotInUse { get; }

        /// <summary>
        /// Raw restriction text; kept as string.
        /// </summary>
        string Only { get; }

        /// <summary>
        /// Returns the identifier used to tell remarks apart.
        /// </summary>
        String GetIdentifier();
	}
}
