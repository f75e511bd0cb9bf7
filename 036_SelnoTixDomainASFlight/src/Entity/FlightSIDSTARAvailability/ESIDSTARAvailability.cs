/*
 * Describes when a SID/STAR procedure is available for an aircraft type at an airport, with
 * optional weekdays, time window, runway and remarks. Equality and the identifier both rest on
 * aircraft type, airport and procedure ident.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSIDSTARAvailability
{
	public class ESIDSTARAvailability : IESIDSTARAvailability, IEquatable<ESIDSTARAvailability>, Identifiable<string>
	{
        public IEAircraft TypeOfAircraft { get; set; }

        public IAirport Airport { get; set; }

        public string ProcedureIdent { get; set; }

        public string PointId { get; set; }

		public bool IsAvailable { get; set; }

        public IAirport FromToAirport { get; set; }

		public string Runway { get; set; }

        public List<DayOfWeek> Weekdays { get; set; }

        public DateTime? FromTime { get; set; }

        public DateTime? ToTime { get; set; }
		
		public string Remarks { get; set; }

        /// <summary>
        /// Aircraft and airport are compared null-safely, with two nulls counting as equal;
        /// IsAvailable, the times and the other fields are ignored.
        /// </summary>
        public bool Equals(ESIDSTARAvailability other)
        {
            return other != null && object.Equals(TypeOfAircraft, other.TypeOfAircraft) &&
                (Airport == null ? other.Airport == null : Airport.Equals(other.Airport)) && ProcedureIdent.Equals(other.ProcedureIdent);
        }
        
        /// <summary>
        /// Parts are joined with no separator and a null part adds nothing, so aircraft "X", no
        /// airport and procedure "P" give "XP".
        /// </summary>
        public string GetIdentifier()
        {
            return 
                (TypeOfAircraft == null ? "" : TypeOfAircraft.GetIdentifier()) + 
                (Airport == null ? "" : Airport.Identifier) + 
                ProcedureIdent;
        }
    }
}
