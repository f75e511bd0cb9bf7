using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightFuelRules
{
    /// <summary>
    /// Configured fuel rule. An empty criterion field matches every flight in EFuelRuleMatcher.
    /// </summary>
    public class EFuelRule : IEFuelRule, IEquatable<EFuelRule>, Identifiable<string>
    {
        /// <summary>
        /// Aircraft types the rule applies to
        /// </summary>
        public IEnumerable<IEAircraft> TypeOfAircraft { get; set; }

        /// <summary>
        /// Designator followed by unique number that identifies a flight
        /// </summary>
        public string FlightNumber { get; set; }

        /// <summary>
        /// Tail numbers the rule applies to
        /// </summary>
        public IEnumerable<string> TailNumber { get; set; }

        /// <summary>
        /// Identifier of the departure airport
        /// </summary>
        public string DepartureAirportIdentifier { get; set; }

        /// <summary>
        /// Identifier of the destination airport
        /// </summary>
        public string DestinationAirportIdentifier { get; set; }

        /// <summary>
        /// Final reserve time in minutes
        /// </summary>
        public string FinalReserveMinutes { get; set; }

        /// <summary>
        /// Final reserve fuel
        /// </summary>
        public int FinalReserveFuel { get; set; }

        /// <summary>
        /// Additional time when there are no alternates
        /// </summary>
        public int AdditionalTimeIfNoAlternates { get; set; }

        /// <summary>
        /// Additional fuel when there are no alternates
        /// </summary>
        public int AdditionalFuelIfNoAlternates { get; set; }

        /// <summary>
        /// Holding fuel time in minutes
        /// </summary>
        public string HoldingFuelMinutes { get; set; }

        /// <summary>
        /// Holding fuel
        /// </summary>
        public int HoldingFuel { get; set; }

        /// <summary>
        /// Contigency fuel time in minutes
        /// </summary>
        public string ContigencyFuelMinutes { get; set; }

        /// <summary>
        /// Contigency fuel
        /// </summary>
        public string ContigencyFuel { get; set; }

        /// <summary>
        /// The fields from here on are compared with ==, which for strings compares values.
        /// </summary>
        public string RuleName {get; set; }

        public string FinalReserveAltitude { get; set; }

        public string FuelFlowType { get ; set ;}

        public string ContigencyFuelPercentage { get ; set ;}

        /// <summary>
        /// Remarks
        /// </summary>
        public string Remark { get; set; }

        /// <summary>
        /// Exclusion criteria. The matcher rejects a rule when these equal the flight's airport.
        /// </summary>
        public string NotDepartureAirportIdentifier { get; set; }
        public string NotDestinationAirportIcaoCode { get; set; }

        #region Methods
        #region IEquatable<EFuelRule> Members

        /// <summary>
        /// The collection properties are compared by their contents. The string fields are
        /// compared by value and may be null. The two Not fields are left out of the comparison.
        /// </summary>
        public bool Equals(EFuelRule other)
        {
            if (other == null)
            {
                return false;
            }

            return SequencesEqual(TypeOfAircraft, other.TypeOfAircraft) &&
                string.Equals(FlightNumber, other.FlightNumber) &&
                SequencesEqual(TailNumber, other.TailNumber) &&
                string.Equals(DepartureAirportIdentifier, other.DepartureAirportIdentifier) &&
                string.Equals(DestinationAirportIdentifier, other.DestinationAirportIdentifier) &&
                string.Equals(FinalReserveMinutes, other.FinalReserveMinutes) &&
                FinalReserveFuel == other.FinalReserveFuel &&
                AdditionalTimeIfNoAlternates == other.AdditionalTimeIfNoAlternates &&
                AdditionalFuelIfNoAlternates == other.AdditionalFuelIfNoAlternates &&
                string.Equals(HoldingFuelMinutes, other.HoldingFuelMinutes) &&
                HoldingFuel == other.HoldingFuel &&
                string.Equals(ContigencyFuelMinutes, other.ContigencyFuelMinutes) &&
                ContigencyFuel == other.ContigencyFuel &&
                RuleName == other.RuleName && 
                FinalReserveAltitude == other.FinalReserveAltitude &&
                FuelFlowType == other.FuelFlowType && 
                ContigencyFuelPercentage == other.ContigencyFuelPercentage &&
                Remark == other.Remark;
        }

        private static bool SequencesEqual<T>(IEnumerable<T> a, IEnumerable<T> b)
        {
            return ReferenceEquals(a, b) || (a != null && b != null && a.SequenceEqual(b));
        }

        #endregion
        #endregion

        #region NavigationDatabase.Interfaces.Identifiable<string> Members

        /// <summary>
        /// Sequences contribute their items: aircraft by their identifiers. There
        /// is no separator between the destination and FinalReserveMinutes, and the string ends
        /// with a ':'.
        /// </summary>
        public string GetIdentifier()
        {
            return string.Join(",", (TypeOfAircraft ?? Enumerable.Empty<IEAircraft>()).Select(a => a.GetIdentifier())) + ":" +
                FlightNumber + ":" +
                string.Join(",", TailNumber ?? Enumerable.Empty<string>()) + ":" +
                DepartureAirportIdentifier + ":" +
                DestinationAirportIdentifier +
                FinalReserveMinutes + ":" +
                FinalReserveFuel.ToString() + ":" +
                AdditionalTimeIfNoAlternates.ToString() + ":" +
                AdditionalFuelIfNoAlternates.ToString() + ":";
        }
        #endregion
    }
}
