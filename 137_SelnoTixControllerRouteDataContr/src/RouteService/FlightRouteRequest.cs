/*
 * Plain data classes that Json.NET reads and writes as camelCase JSON objects describing aircraft,
 * airports, airspaces, countries and equipment, with each property bound to a fixed key by
 * JsonProperty so renaming a C# member leaves the wire format unchanged. The types nest inside one
 * another, from avoidance lists of airspaces and countries to equipment groups holding capability
 * flags. None of them holds logic or validates values.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace SelnoTix.Controller.RouteDataController.RouteService
{
    [JsonObject("aircraft")]
    public class Aircraft
    {
        [JsonProperty("typeOfAircraft")]
        public string TypeOfAircraft { get; set; }

        [JsonProperty("tailNumber")]
        public string TailNumber { get; set; }

        [JsonProperty("wakeTurbulenceCategory")]
        public string WakeTurbulenceCategory { get; set; }

        /// <summary>
        /// When the key is absent from the JSON this stays 0, which cannot be told apart from a
        /// real zero weight.
        /// </summary>
        [JsonProperty("takeOffWeightInKilo")]
        public int TakeOffWeightInKilo { get; set; }
    }


    [JsonObject("airport")]
    public class Airport
    {
        [JsonProperty("icao")]
        public string Icao { get; set; }
    }

    [JsonObject("airspace")]
    public class Airspace
    {
        /// <summary>
        /// The lowercase member names do not matter on the wire, because the attribute fixes the
        /// JSON key.
        /// </summary>
        [JsonProperty("type")]
        public string type { get; set; }

        [JsonProperty("icao")]
        public string icao { get; set; }
    }

    [JsonObject("airspaceConfiguration")]
    public class AirspaceConfiguration
    {
        /// <summary>
        /// Json.NET fills this with a list on read, but a missing key leaves it null, so code that
        /// reads it must check for null before enumerating.
        /// </summary>
        [JsonProperty("avoidingAirspaces")]
        public IEnumerable<Airspace> AvoidingAirspaces { get; set; }
    }


    [JsonObject("country")]
    public class Country
    {
        [JsonProperty("iso3")]
        public string iso3 { get; set; }
    }

    [JsonObject("countryConfiguration")]
    public class CountryConfiguration
    {
        [JsonProperty("avoidingCountries")]
        public IEnumerable<Country> AvoidingCountries { get; set; }
    }

    /// <summary>
    /// Every flag here defaults to false when its key is missing, so an absent capability reads the
    /// same as one declared unavailable.
    /// </summary>
    [JsonObject("acarsEquipment")]
    public class ACARSEquipment
    {
        [JsonProperty("fmcwpracars")]
        public bool FMCWPRACARS { get; set; }

        [JsonProperty("dfis")]
        public bool DFIS { get; set; }

        [JsonProperty("pdc")]
        public bool PDC { get; set; }
    }

    [JsonObject("adsCapabilities")]
    public class ADSCapabilities
    {
        [JsonProperty("adsb1090out")]
        public bool ADSB1090Out { get; set; }

        [JsonProperty("adsb1090inOut")]
        public bool ADSB1090InOut { get; set; }

        [JsonProperty("adsbUatOut")]
        public bool ADSBUATOut { get; set; }

        [JsonProperty("adsbUatInOut")]
        public bool ADSBUATInOut { get; set; }

        [JsonProperty("adsvdlMode4out")]
        public bool ADSVDLMode4Out { get; set; }

        [JsonProperty("adsvdlMode4outIn")]
        public bool ADSVDLMode4OutIn { get; set; }

        [JsonProperty("adscfans1a")]
        public bool ADSCFANS1A { get; set; }

        [JsonProperty("adscatn")]
        public bool ADSCATN { get; set; }
    }

    [JsonObject("aircraftEquipment")]
    public class AircraftEquipment
    {
        [JsonProperty("performanceBasedNavigation")]
        public PerformanceBasedNavigation PerformanceBasedNavigation { get; set; }

        [JsonProperty("radioAndNavEquipment")]
        public RadioAndNavEquipment RadioAndNavEquipment { get; set; }

        /// <summary>
        /// Free-form strings that are passed through as they are, with no format checked here.
        /// </summary>
        [JsonProperty("navigationEquipment")]
        public string NavigationEquipment { get; set; }

        [JsonProperty("communicationEquipment")]
        public string CommunicationEquipment { get; set; }

        [JsonProperty("datalink")]
        public DatalinkCapabilities Datalink { get; set; }
    }
}
