/*
 * Holds a flight-level band, MaxFL and MinFL, with a description and annex text, tied to an ADEP
 * and DEST airport pair.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public class EFlightLevelLimit
    {
        public EFlightLevelLimit()
        {
            
        }
		/// <summary>
		/// Copies each argument into the matching property unchanged; the order of MinFL and MaxFL
		/// is not checked.
		/// </summary>
		public EFlightLevelLimit(String Annex, IAirport ADEP, IAirport DEST, int MaxFL, int MinFL, String Description)
        {
            this.Annex = Annex;
            this.ADEP = ADEP;
            this.DEST = DEST;
            this.MaxFL = MaxFL;
            this.MinFL = MinFL;
            this.Description = Description;
        }
        public String Annex { get; set; }
        public IAirport ADEP { get; set; }
        public IAirport DEST { get; set; }
        public int MaxFL { get; set; }
        public int MinFL { get; set; }
        public String Description { get; set; }
    }
}
