/*
 * Holds extended airport reference data: contact details, opening and tower hours, frequencies,
 * customs, fuel type, lighting, one runway's size, nearby hotels and time zone. Airport exposes it
 * through ExtendedAcukwikAirportData. None of the collection or object properties has an
 * initializer, so each stays null until assigned, and callers must check before enumerating.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AcukwikAirportData : EntityBase
    {
        #region  Properties

        public string AirportCity { get; set; }

        public string AirportEmail { get; set; }

        public IEnumerable<AirportFrequency> AirportFrequencies { get; set; }

        public string AirportHours { get; set; }

        public IEnumerable<AirportInformation> AirportInfos { get; set; }
        public IEnumerable<AirportListing> AirportListings { get; set; }

        public string AirportName { get; set; }

        public string AirportWebsite { get; set; }

        public string ApproachList { get; set; }

        public string ControlTowerHours { get; set; }

        public string Country { get; set; }

        public IEnumerable<AirportCustom> Customs { get; set; }

        public IEnumerable<CustomsPhone> CustomsPhones { get; set; }

        public AirportFuelType FuelType { get; set; }

        public string FullAirportName { get; set; }

        /// <summary>
        /// HandlingMandatory, HasCustomsFacilities and SlotsRequired are plain bools, so a value
        /// that was never set reads the same as false.
        /// </summary>
        public bool HandlingMandatory { get; set; }

        public bool HasCustomsFacilities { get; set; }

        /// <summary>
        /// IATA and ICAO are separate strings from Airport.IATACode and Airport.ICAOCode; nothing
        /// here keeps the two copies equal.
        /// </summary>
        public string IATA { get; set; }

        public string ICAO { get; set; }

        public AirportLighting Lighting { get; set; }

        public IEnumerable<Hotel> NearbyHotels { get; set; }

        public Opened24Hours Opened24Hours { get; set; }

        /// <summary>
        /// RunwayID, RunwayLength and RunwayWidth describe a single runway, apart from the
        /// Airport.Runways collection.
        /// </summary>
        public string RunwayID { get; set; }

        public Length RunwayLength { get; set; }

        public Length RunwayWidth { get; set; }

        public bool SlotsRequired { get; set; }

        public string StateProvinceAbbreviation { get; set; }

        public AirportTimeZone TimeZone { get; set; }

        public string TowerPhone { get; set; }

        #endregion
    }
}
