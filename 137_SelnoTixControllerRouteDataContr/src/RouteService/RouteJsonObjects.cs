/*
 * Newtonsoft.Json data classes for a route service's request and route bodies. Each property's
 * wire key comes from its JsonProperty attribute, so C# names can be renamed without changing the
 * payload, but keys cannot. Request nests airports, aircraft, flight times, a FlightSpecification
 * with its FlightLevelConfiguration, and equipment, point, airspace, country and route-constraint
 * settings. Route carries one returned route with its RoutePoints and a RouteRemark of errors,
 * warnings and info. The classes hold no logic: on reading, a key absent from the JSON leaves a
 * bool false, a number 0 and a reference null.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace SelnoTix.Controller.RouteDataController.RouteService
{
    /// <summary>
    /// The string in JsonObject sets the container's id and never appears as a key; only the
    /// JsonProperty names below do. Every flag is a plain bool, so an omitted key reads as false.
    /// </summary>
    [JsonObject("performanceBasedNavigation")]
    public class PerformanceBasedNavigation
    {
        /// <summary>
        /// Keys differ from property names in case, e.g. RNAV5INSOrIRS is written as
        /// "rnav5insOrIrs". On reading, Json.NET falls back to a case-insensitive match, but
        /// writing always uses the exact key.
        /// </summary>
        [JsonProperty("rnav10")]
        public bool RNAV10 { get; set; }
        [JsonProperty("rnav5all")]
        public bool RNAV5All { get; set; }
        [JsonProperty("rnav5gnss")]
        public bool RNAV5GNSS { get; set; }
        [JsonProperty("rnav5dme")]
        public bool RNAV5DME { get; set; }
        [JsonProperty("rnav5vordme")]
        public bool RNAV5VORDME { get; set; }
        [JsonProperty("rnav5insOrIrs")]
        public bool RNAV5INSOrIRS { get; set; }
        [JsonProperty("rnav5loranC")]
        public bool RNAV5LoranC { get; set; }
        [JsonProperty("rnav2all")]
        public bool RNAV2All { get; set; }
        [JsonProperty("rnav2gnss")]
        public bool RNAV2GNSS { get; set; }
        [JsonProperty("rnav2dmedme")]
        public bool RNAV2DMEDME { get; set; }
        [JsonProperty("rnav2dmedmeiru")]
        public bool RNAV2DMEDMEIRU { get; set; }
        [JsonProperty("rnav1all")]
        public bool RNAV1All { get; set; }
        [JsonProperty("rnav1gnss")]
        public bool RNAV1GNSS { get; set; }
        [JsonProperty("rnav1dmedme")]
        public bool RNAV1DMEDME { get; set; }
        [JsonProperty("rnav1dmedmeiru")]
        public bool RNAV1DMEDMEIRU { get; set; }
        [JsonProperty("rnp4")]
        public bool RNP4 { get; set; }
        [JsonProperty("rnp1all")]
        public bool RNP1All { get; set; }
        [JsonProperty("rnp1gnss")]
        public bool RNP1GNSS { get; set; }
        [JsonProperty("rnp1dme")]
        public bool RNP1DME { get; set; }
        [JsonProperty("rnp1dmeiru")]
        public bool RNP1DMEIRU { get; set; }
        [JsonProperty("rnpApproach")]
        public bool RNPApproach { get; set; }
        [JsonProperty("rnpApproachBarovnav")]
        public bool RNPApproachBAROVNAV { get; set; }
        [JsonProperty("rnpARApproachWithRf")]
        public bool RNPARApproachWithRF { get; set; }
        [JsonProperty("rnpARApproachWithoutRf")]
        public bool RNPARApproachWithoutRF { get; set; }
    }

    /// <summary>
    /// Bool flags mixed with four nested objects: RCPEquipment, ACARSEquipment, CPDLCEquipment and
    /// RTFEquipment. Each nested object stays null when its key is missing, so readers must check
    /// for null before reaching into it.
    /// </summary>
    [JsonObject("radioAndNavEquipment")]
    public class RadioAndNavEquipment
    {
        [JsonProperty("rcpEquipment")]
        public RCPEquipment RCPEquipment { get; set; }
        [JsonProperty("gbasLandingSystem")]
        public bool GBASLandingSystem { get; set; }
        [JsonProperty("lpv")]
        public bool LPV { get; set; }
        [JsonProperty("loran")]
        public bool LORAN { get; set; }
        [JsonProperty("dme")]
        public bool DME { get; set; }
        [JsonProperty("acarsEquipment")]
        public ACARSEquipment ACARSEquipment { get; set; }
        [JsonProperty("adf")]
        public bool ADF { get; set; }
        [JsonProperty("gnss")]
        public bool GNSS { get; set; }
        [JsonProperty("hfrtf")]
        public bool HFRTF { get; set; }
        [JsonProperty("ins")]
        public bool INS { get; set; }
        [JsonProperty("cpdlcEquipment")]
        public CPDLCEquipment CPDLCEquipment { get; set; }
        [JsonProperty("mls")]
        public bool MLS { get; set; }
        [JsonProperty("ils")]
        public bool ILS { get; set; }
        [JsonProperty("rtfEquipment")]
        public RTFEquipment RTFEquipment { get; set; }
        [JsonProperty("vor")]
        public bool VOR { get; set; }
        [JsonProperty("pbn")]
        public bool PBN { get; set; }
        [JsonProperty("standardEquipment")]
        public bool StandardEquipment { get; set; }
        [JsonProperty("uhf")]
        public bool UHF { get; set; }
        [JsonProperty("vhf")]
        public bool VHF { get; set; }
        [JsonProperty("mnps")]
        public bool MNPS { get; set; }
        [JsonProperty("tacan")]
        public bool TACAN { get; set; }
        [JsonProperty("rvsm")]
        public bool RVSM { get; set; }
        [JsonProperty("vhf833spacing")]
        public bool VHF833Spacing { get; set; }
        [JsonProperty("other")]
        public bool Other { get; set; }
    }

    /// <summary>
    /// Nine independent flags keyed "rcp1" to "rcp9"; nothing here ties one to another.
    /// </summary>
    [JsonObject("rcpEquipment")]
    public class RCPEquipment
    {
        [JsonProperty("rcp1")]
        public bool RCP1 { get; set; }
        [JsonProperty("rcp2")]
        public bool RCP2 { get; set; }
        [JsonProperty("rcp3")]
        public bool RCP3 { get; set; }
        [JsonProperty("rcp4")]
        public bool RCP4 { get; set; }
        [JsonProperty("rcp5")]
        public bool RCP5 { get; set; }
        [JsonProperty("rcp6")]
        public bool RCP6 { get; set; }
        [JsonProperty("rcp7")]
        public bool RCP7 { get; set; }
        [JsonProperty("rcp8")]
        public bool RCP8 { get; set; }
        [JsonProperty("rcp9")]
        public bool RCP9 { get; set; }
    }

    [JsonObject("rtfEquipment")]
    public class RTFEquipment
    {
        [JsonProperty("rtfsatcominmarsat")]
        public bool RTFSATCOMINMARSAT { get; set; }
        [JsonProperty("rtfsatcommtsat")]
        public bool RTFSATCOMMTSAT { get; set; }
        [JsonProperty("rtfsatcomirdium")]
        public bool RTFSATCOMIRDIUM { get; set; }
    }

    /// <summary>
    /// Two independent ints. Any ordering of minimum against maximum is left to whoever fills them.
    /// </summary>
    [JsonObject("flightLevelConfiguration")]
    public class FlightLevelConfiguration
    {
        [JsonProperty("minCruiseFlightLevel")]
        public int MinCruiseFlightLevel { get; set; }
        [JsonProperty("maxCruiseFlightLevel")]
        public int MaxCruiseFlightLevel { get; set; }
    }

    /// <summary>
    /// FlightRule and FlightType are free strings here, whereas RouteRequestFactory maps them to
    /// client enums. A missing "cruiseSpeed" reads as 0.
    /// </summary>
    [JsonObject("flightSpecification")]
    public class FlightSpecification
    {
        [JsonProperty("flightRule")]
        public string FlightRule { get; set; }
        [JsonProperty("flightType")]
        public string FlightType { get; set; }
        [JsonProperty("flightLevelConfiguration")]
        public FlightLevelConfiguration FlightLevelConfiguration { get; set; }
        [JsonProperty("cruiseSpeed")]
        public int CruiseSpeed { get; set; }
    }

    [JsonObject("flightTimes")]
    public class FlightTimes
    {
        /// <summary>
        /// A missing key leaves DateTime.MinValue rather than null, since the property is not
        /// nullable.
        /// </summary>
        [JsonProperty("scheduledTimeOfDeparture")]
        public DateTime ScheduledTimeOfDeparture { get; set; }
    }

    /// <summary>
    /// A point read without a "position" key has a null Position, so it is identified by Designator
    /// alone.
    /// </summary>
    [JsonObject("point")]
    public class Point
    {
        [JsonProperty("designator")]
        public string Designator { get; set; }
        [JsonProperty("position")]
        public Position Position { get; set; }
    }

    /// <summary>
    /// A missing key leaves null rather than an empty sequence; when present, Json.NET fills each
    /// IEnumerable with a list.
    /// </summary>
    [JsonObject("pointConfiguration")]
    public class PointConfiguration
    {
        [JsonProperty("viaPoints")]
        public IEnumerable<Point> ViaPoints { get; set; }
        [JsonProperty("avoidingPoints")]
        public IEnumerable<Point> AvoidingPoints { get; set; }
    }

    /// <summary>
    /// An absent key gives 0, which is itself a valid coordinate. A point at 0,0 therefore cannot
    /// be told apart from one whose position fields were omitted by these values alone.
    /// </summary>
    [JsonObject("position")]
    public class Position
    {
        [JsonProperty("latitude")]
        public double Latitude { get; set; }
        [JsonProperty("longitude")]
        public double Longitude { get; set; }
    }

    /// <summary>
    /// Several keys differ from the property names, e.g. DepartureAirport is "departure" and
    /// PointConfigurations is "pointConfiguration".
    /// </summary>
    [JsonObject("request")]
    public class Request
    {
        [JsonProperty("aircraft")]
        public Aircraft Aircraft { get; set; }
        [JsonProperty("departure")]
        public Airport DepartureAirport { get; set; }
        [JsonProperty("destination")]
        public Airport DestinationAirport { get; set; }
        [JsonProperty("flightTimes")]
        public FlightTimes FlightTimes { get; set; }
        [JsonProperty("flightSpecification")]
        public FlightSpecification FlightSpecification { get; set; }
        [JsonProperty("equipment")]
        public Equipment Equipment { get; set; }
        [JsonProperty("pointConfiguration")]
        public PointConfiguration PointConfigurations { get; set; }
        [JsonProperty("airspaceConfiguration")]
        public AirspaceConfiguration AirspaceConfigurations { get; set; }
        [JsonProperty("countryConfiguration")]
        public CountryConfiguration CountryConfigurations { get; set; }
        [JsonProperty("routeConstraint")]
        public RouteConstraint RouteConstraints { get; set; }
    }

    [JsonObject("routeConstraint")]
    public class RouteConstraint
    {
        /// <summary>
        /// The service sees the key "forceOrganizedTrackSystem", not the property name.
        /// </summary>
        [JsonProperty("forceOrganizedTrackSystem")]
        public bool UseOrganizedTrackSystem { get; set; }
    }

    [JsonObject("remark")]
    public class Remark
    {
        [JsonProperty("description")]
        public string Description { get; set; }
    }

    /// <summary>
    /// Route returned by the service; "gcd" is the ground distance and "calvelia" the air distance,
    /// both as doubles.
    /// </summary>
    [JsonObject("route")]
    public class Route
    {
        /// <summary>
        /// Read from a GUID string; a value that is not a valid GUID makes deserialization throw.
        /// </summary>
        [JsonProperty("id")]
        public Guid Id { get; set; }
        [JsonProperty("atcRoute")]
        public string ATCRoute { get; set; }
        [JsonProperty("routeSource")]
        public string RouteSource { get; set; }
        [JsonProperty("gcd")]
        public double GroundDistance { get; set; }
        [JsonProperty("calvelia")]
        public double AirDistance { get; set; }
        /// <summary>
        /// Both maxima are doubles, while the per-point FlightLevel and TrueAirSpeed are ints. The
        /// keys must keep their exact spelling for these values to be read.
        /// </summary>
        [JsonProperty("maxCrusingFlightLevel")]
        public double MaxCruisingFlightLevel { get; set; }
        [JsonProperty("maxCrusingSpeed")]
        public double MaxCruisingSpeed { get; set; }
        /// <summary>
        /// Whole minutes; a fractional number in the payload fails to read into this int.
        /// </summary>
        [JsonProperty("estimatedFlightTimeInMinutes")]
        public int EstimatedFlightTimeInMinutes { get; set; }
        [JsonProperty("routePoints")]
        public IEnumerable<RoutePoint> RoutePoints { get; set; }

        /// <summary>
        /// A single object holding three lists, not an array of remarks.
        /// </summary>
        [JsonProperty("remarks")]
        public RouteRemark Remarks { get; set; }
    }

    [JsonObject("remarks")]
    public class RoutePoint
    {
        [JsonProperty("connectionToNext")]
        public string ConnectionToNext { get; set; }
        /// <summary>
        /// A plain string here, not the Point class with designator and position declared above.
        /// </summary>
        [JsonProperty("point")]
        public string Point { get; set; }
        [JsonProperty("flightLevel")]
        public int FlightLevel { get; set; }
        [JsonProperty("trueAirSpeed")]
        public int TrueAirSpeed { get; set; }
        [JsonProperty("gcd")]
        public double GroundDistance { get; set; }
        [JsonProperty("calvelia")]
        public double AirDistance { get; set; }
    }

    /// <summary>
    /// Each list is null when the service omits its key, so an absent list and an empty array read
    /// differently.
    /// </summary>
    [JsonObject("routeRemark")]
    public class RouteRemark
    {
        [JsonProperty("errors")]
        public IEnumerable<Remark> Errors { get; set; }
        [JsonProperty("warnings")]
        public IEnumerable<Remark> Warnings { get; set; }
        [JsonProperty("info")]
        public IEnumerable<Remark> Info { get; set; }
    }
}
