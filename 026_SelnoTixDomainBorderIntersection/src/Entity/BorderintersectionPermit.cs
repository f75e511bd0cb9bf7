/*
 * Describes one border crossing permit: the flights it covers (status values, aircraft types,
 * flight numbers, departure window and weekdays), the countries and points involved, and the
 * permit text. Each instance gets a fresh GUID string as Id, which GetIdentifier returns, so two
 * permits that are equal by Equals still carry different Ids.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.BorderIntersection;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.BorderIntersection.Entity
{
    public class BorderIntersectionPermit : IBorderIntersectionPermit, IEquatable<BorderIntersectionPermit>, Identifiable<string>
    {

        public BorderIntersectionPermit()
        {
            Id = Guid.NewGuid().ToString();
        }
        public List<string> STS { get; set; }

        public List<IEAircraftType> AirCraftTypes { get; set; }

        public List<string> FltNumbers { get; set; }

        public DateTime? DepartureFromDateTime { get; set; }

        public DateTime? DepartureToDateTime { get; set; }

        public List<System.DayOfWeek> Weekdays { get; set; }

        public IECountryCode DepartureCountryCode { get; set; }

        public IECountryCode CountryCode { get; set; }

        public IECountryCode DestinationCountryCode { get; set; }

        public string EntryPoint { get; set; }

        public string ATCRoute { get; set; }

        public string ExitPoint { get; set; }

        public string Permit { get; set; }

        public string Id { get; private set; }

        public bool Equals(BorderIntersectionPermit other)
        {
            // A null other never matches; null properties match only null properties.
            if (other == null) return false;
            // Only flight numbers, the two departure bounds, aircraft types, STS, CountryCode and
            // Permit are compared. Departure and destination country codes, weekdays, entry and
            // exit points, ATC route and Id are ignored. The list properties go through
            // object.Equals, which for List<T> compares references, so two separately built lists
            // with the same contents do not count as equal.
            return object.Equals(FltNumbers, other.FltNumbers) && DepartureFromDateTime.Equals(other.DepartureFromDateTime) && DepartureToDateTime.Equals(other.DepartureToDateTime) &&
                object.Equals(this.AirCraftTypes, other.AirCraftTypes) && object.Equals(this.STS, other.STS) && object.Equals(CountryCode, other.CountryCode) && Permit == other.Permit;
        }

        public string GetIdentifier()
        {
            return Id;
        }
    }

}
