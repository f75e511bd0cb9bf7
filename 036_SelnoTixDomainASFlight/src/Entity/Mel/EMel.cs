/*
 * Represents one MEL configuration record: the aircraft types, flight number and tail numbers it
 * is scoped to, and the limits it imposes, such as maximum flight level, take-off and landing
 * mass, passenger limit, MNPS, ETOPS and RVSM permissions, fuel and speed deviations, anti-ice and
 * ATC equipment fields. Equals compares the scope and limit fields value by value, while
 * GetIdentifier builds a colon-separated string key from a shorter subset of them.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Entity.Mel
{  public class EMel : IEMel, IEquatable<EMel>, Identifiable<string>
    {
        public bool IsActive { get; set; }      
        /// <summary>
        /// GetIdentifier joins this sequence with no null substitute, unlike TailNumber, so it has
        /// to be set before an identifier is built; an empty sequence yields an empty segment.
        /// </summary>
        public IEnumerable<string> TypeOfAircraftIcao { get; set; }      
        public string FlightNumber { get; set; }      
        /// <summary>
        /// GetIdentifier writes a null value as an empty segment, but Equals passes it straight to
        /// SequenceEqual, where a null sequence throws ArgumentNullException.
        /// </summary>
        public IEnumerable<string> TailNumber { get; set; }      
        public string MELItemNumber { get; set; }              
        public int MaxFlightLevel { get; set; }      
        public int MaxTakeOffMass { get; set; }      
        public int MaxLandingMass { get; set; }      
        public int PaxLimit { get; set; }      
        public string Airport { get; set; }      
        public bool MNPS { get; set; }      
        public bool ETOPS { get; set; }      
        public int ETOPSMin { get; set; }      
        public bool RVSM { get; set; }      
        /// <summary>
        /// Equals compares these nullable fields with the lifted == operator, so two nulls are
        /// equal and null never equals a number.
        /// </summary>
        public int? AddFuelDev { get; set; }      
        public int? SpeedDev { get; set; }      
        public bool AntiIce { get; set; }      
        public string ATCEquip10a { get; set; }      
        public string ATCEquip10b { get; set; }      
        public string Remarks { get; set; }      
        public string Description { get; set; }      
        public string NotInUse17 { get; set; }      
        public string NotInUse18 { get; set; }      
        public string NotInUse19 { get; set; }      
        public string NotInUse21 { get; set; }      
        public string NotInUse22 { get; set; }      
        public string NotInUse23 { get; set; }     
        /// <summary>
        /// Compares the aircraft type and tail sequences item by item. A null FlightNumber, Airport, ATC
        /// field or Remarks, or a null other, throws. MELItemNumber, IsActive, Description and the
        /// NotInUse fields are not compared.
        /// </summary>
        public bool Equals(EMel other)
        {
            return (TypeOfAircraftIcao.SequenceEqual(other.TypeOfAircraftIcao)
                && FlightNumber.Equals(other.FlightNumber)
                && TailNumber.SequenceEqual(other.TailNumber)
                && MaxFlightLevel == other.MaxFlightLevel
                && MaxTakeOffMass == other.MaxTakeOffMass
                && MaxLandingMass == other.MaxLandingMass
                && PaxLimit == other.PaxLimit
                && Airport.Equals(other.Airport)
                && MNPS == other.MNPS
                && ETOPS == other.ETOPS
                && ETOPSMin == other.ETOPSMin
                && RVSM == other.RVSM
                && AddFuelDev == other.AddFuelDev
                && SpeedDev == other.SpeedDev
                && AntiIce == other.AntiIce
                && ATCEquip10a.Equals(other.ATCEquip10a)
                && ATCEquip10b.Equals(other.ATCEquip10b)
                && Remarks.Equals(other.Remarks));
        }
       
        /// <summary>
        /// ETOPS, RVSM, the deviations and Remarks never reach the key, so records that differ only
        /// there share an identifier; MNPS prints as True or False.
        /// </summary>
        public string GetIdentifier()
        {
            // Sequences are joined item by item with ",". MaxTakeOffMass and
            // MaxLandingMass run together with no separator, so 70000 and 60000 give "7000060000".
            // Only fields up to MNPS are included, with a trailing ":".
            return string.Join(",", TypeOfAircraftIcao) + ":" + FlightNumber + ":" + string.Join(",", TailNumber ?? new string[0]) + ":" + MaxFlightLevel + ":" + MaxTakeOffMass + MaxLandingMass + ":" + PaxLimit + ":" + Airport + ":" + MNPS + ":";
        }
    }
}
