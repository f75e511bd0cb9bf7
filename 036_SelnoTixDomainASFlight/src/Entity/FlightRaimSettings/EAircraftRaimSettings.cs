/*
 * Holds an aircraft's RAIM settings keyed by AircraftName, which GetIdentifier returns and Equals
 * compares.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;

namespace SelnoTix.Domain.ASFlight.Entity.FlightRaimSettings
{
    public class EAircraftRaimSettings : IEAircraftRaimSettings, IEquatable<EAircraftRaimSettings>, Identifiable<string>
    {
        public string AircraftName { get; set; }
        public string Receiver { get; set; }
        public string Algorithm { get; set; }
        public bool SelectiveAvailability { get; set; }
        public bool BaroAided { get; set; }
        
        /// <summary>
        /// Only AircraftName is compared, so two settings for the same aircraft name count as equal
        /// even when receiver, algorithm or flags differ.
        /// </summary>
        public bool Equals(EAircraftRaimSettings other)
        {
            return AircraftName.Equals(other.AircraftName);
        }
        
        public string GetIdentifier()
        {
            return AircraftName;
        }

    }
}
