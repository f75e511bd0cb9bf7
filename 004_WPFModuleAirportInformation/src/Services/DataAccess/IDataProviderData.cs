/*
 * Read-only view of one airport's data: identifying codes, name, position, elevation, magnetic
 * variation, runways, contact details and other text fields, where Remarks is the only settable
 * member.
 */
using System.Collections.Generic;

namespace WPFModule.AirportInformation.Services.DataAccess
{
    public interface IDataProviderData
    {
        string ICAO { get; }
        string IATA { get; }
        string Name { get; }
        /// <summary>
        /// Nullable, so an airport may have no known position; the formatted string forms are
        /// separate members.
        /// </summary>
        double? Latitude { get; }
        double? Longitude { get; }
        string Elevation { get; }
        string RunwayLength { get; }
        string Var { get; }
        string Remarks { get; set; }
        IEnumerable<IRunwayData> Runways { get; }
        IEnumerable<IDetailsData> Details { get; }
        string PCN { get; }
        string FireCat { get; }
        string FormatedLatitude { get; }
        string FormatedLongitude { get; }
    }
}
