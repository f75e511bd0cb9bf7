/*
 * Plain data types for airspace descriptions and for the inputs to a border-intersection
 * calculation. Airspace carries a name, a shape and lower and upper flight-level limits, and each
 * subclass adds a country code, an ICAO code or nothing. The request type holds the same three
 * calculation options as BorderIntersectionParameters, together with the flight specification and
 * flight log to work on.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using SelnoTix.Domain.ASFlight.FlightSpecification;

namespace SelnoTix.Domain.BorderIntersection.Entity
{
    /// <summary>
    /// KnownType lets a DataContractSerializer accept these four subclasses wherever an Airspace is
    /// declared, for example as items of FirsToCalculateIntersections.
    /// </summary>
    [KnownType(typeof(NationalAirspace))]
    [KnownType(typeof(SpecialActivityAirspace))]
    [KnownType(typeof(TemporaryFlightRestrictedAirspace))]
    [KnownType(typeof(FIR))]
    public class Airspace : SelnoTix.Foundation.ASWebServices.Interfaces.IAirspace
    {
        public string Name { get; set; }
        public string Shape { get; set; }
        public int LowerFLLimit { get; set; }
        public int UpperFLLimit { get; set; }
    }

    public class NationalAirspace : Airspace
    {
        public string CountryCode { get; set; }
        public string CountryName { get; set; }
    }

    public class SpecialActivityAirspace : Airspace
    {
    }

    public class TemporaryFlightRestrictedAirspace : Airspace
    {
    }

    public class FIR : Airspace
    {
        public string ICAOCode { get; set; }
    }

    public class BorderIntersectionParameters
    {
        public bool CalculateAllFIRIntersections { get; set; }
        public bool CalculateCountryBorderIntersections { get; set; }
        /// <summary>
        /// Typed as the base Airspace, so items can be any of the known subclasses.
        /// </summary>
        public List<Airspace> FirsToCalculateIntersections { get; set; }
    }

    public class CalculateBorderIntersectionRequest
    {
        public string PPSName { get; set; }
        public string PPSUserName { get; set; }
        public EFlightSpecification FlightSpecification { get; set; }
        public SelnoTix.Domain.ASFlight.FlightLog.EFlightLog FlightLog { get; set; }
        public bool CalculateCountryBorderIntersections { get; set; }
        public bool CalculateAllFIRIntersections { get; set; }
        public List<Airspace> FirsToCalculateIntersections { get; set; }
    }
    public class Area
    {
        public string Code { get; set; }
        public string Name { get; set; }
    }
}
