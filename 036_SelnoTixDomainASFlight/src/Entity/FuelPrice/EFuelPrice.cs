/*
 * Holds one configured fuel price for an airport: a price and a fixed uplift cost, optionally
 * narrowed to destination airports and a flight number, plus a match weight. EFuelPriceMatcher
 * picks these for a flight. Both equality and the identifier rest on the airport, price and fixed
 * uplift cost.
 */
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using Currency = SelnoTix.Utility.ASUnits.Currency.Dollar;

namespace SelnoTix.Domain.ASFlight.Entity.FuelPrice
{
    public class EFuelPrice : IEFuelPrice, IEquatable<EFuelPrice>, Identifiable<string>, IMatchWeightEnabledEntity
    {
        /// <summary>
        /// The mass unit defaults to pounds and every other property starts unset. Airport and
        /// Price must be assigned before GetIdentifier is called.
        /// </summary>
        public EFuelPrice()
        {
            FuelMassUnit = FuelMassUnit.LBS;
        }

        public List<string> DestinationAirportIdentifiers { get; set; }
        public string FltNumber { get; set; }
        public ASMoney FixUpliftCost { get; set; }
        public ASMoney Price { get; set; }
        public FuelMassUnit FuelMassUnit { get; set; }
        public IAirport Airport { get; set; }
        public string AirportICAOCode { get; set; }
        public string AirportIATACode { get; set; }

        /// <summary>
        /// FuelMassUnit, the ICAO and IATA codes and MatchWeight take no part. Two null destination
        /// lists count as equal; one null list and one non-null list count as unequal.
        /// </summary>
        public bool Equals(EFuelPrice other)
        {
            // Destination lists are compared element by element, in order.
            // Any null field on this instance throws.
            return Airport.Equals(other.Airport) && 
                   Price.Equals(other.Price) && 
                   FixUpliftCost.Equals(other.FixUpliftCost) && 
                   FltNumber.Equals(other.FltNumber) && 
                   (DestinationAirportIdentifiers == other.DestinationAirportIdentifiers ||
                    (DestinationAirportIdentifiers != null && other.DestinationAirportIdentifiers != null &&
                     DestinationAirportIdentifiers.SequenceEqual(other.DestinationAirportIdentifiers)));
        }

        public string GetIdentifier()
        {
            // The price is converted to dollars and printed with the invariant culture, so the key
            // does not vary with machine locale. FixUpliftCost uses its own ToString, and
            // destinations and flight number are left out.
            return Airport.GetIdentifier() + ":" + Price.In(new Currency()).ToString(CultureInfo.InvariantCulture) + ":" + FixUpliftCost;
        }

        public int MatchWeight { get; set; }
    }
}
