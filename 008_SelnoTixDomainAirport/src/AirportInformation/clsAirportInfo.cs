using System.Xml.Serialization;

namespace SelnoTix.Domain.Airport.AirportInformation
{
    /// <summary>
    /// An AIrport.
    /// </summary>
    public class clsAirportInfo
    {
        /// <summary>
        /// ICAO name.
        /// </summary>
        public string ICAO { get; set; } = string.Empty;
        /// <summary>
        /// IATA name.
        /// </summary>
        [XmlIgnore]
        public string IATA { get; set; } = string.Empty;

        /// <summary>
        /// Airport name.
        /// </summary>
        [XmlIgnore]
        public string Name { get; set; } = string.Empty;

        /// <summary>
        /// Latitude position of Airport.
        /// </summary>
        [XmlIgnore]
        public string Latitude { get; set; } = string.Empty;
        /// <summary>
        /// Longitude position of Airport.
        /// </summary>
        [XmlIgnore]
        public string Longitude { get; set; } = string.Empty;
        /// <summary>
        /// Elevation of the Airport.
        /// </summary>
        [XmlIgnore]
        public string Elevation { get; set; } = string.Empty;

        /// <summary>
        /// Length of the runway.
        /// </summary>
        [XmlIgnore]
        public string RunwayLength { get; set; } = string.Empty;
        /// <summary>
        /// Variation of the Airport.
        /// </summary>
        [XmlIgnore]
        public string Var { get; set; } = string.Empty;

        /// <summary>
        /// Misc remarks.
        /// </summary>
        public string Remarks { get; set; } = string.Empty;

        /// <summary>
        /// WX related infos.
        /// </summary>
        [XmlIgnore]
        public string WX { get; set; } = string.Empty;

        /// <summary>
        /// Information about thel airport.
        /// </summary>
        public clsAirportDetails Details { get; set; } = new clsAirportDetails();

        /// <summary>
        /// Empty ctor for clsAirportInfo.
        /// </summary>
        public clsAirportInfo()
        {
            // Details also has an initializer. XmlSerializer needs this public parameterless
            // constructor.
            Details = new clsAirportDetails();
            // Runways has no initializer, so this constructor is the only place it is set. It is
            // XmlIgnore, so deserialized objects keep this empty list.
            Runways = new clsRunways();
        }

        /// <summary>
        /// List of Runways at the Airport.
        /// </summary>
        [XmlIgnore]
        public clsRunways Runways { get; set; }
    }
}
