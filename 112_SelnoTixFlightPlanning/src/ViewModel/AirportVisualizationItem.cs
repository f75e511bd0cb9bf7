/*
 * Wraps one airport for map display. Its position becomes the display coordinate, and a text label
 * is built from its codes and name. Extra text can be attached through AdditionalDisplayInfo.
 */
namespace SelnoTix.FlightPlanning.ViewModel
{
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.NavigationDatabase.Interfaces;
    using SelnoTix.Utility.ASErrorHandling;
    using SelnoTix.Utility.ASGeometry.Coordinates;
    using System;

    /// <summary>
    /// Visualization item for airports
    /// </summary>
    public class AirportVisualizationItem : IAirportVisualizationItem, IMapEnabledItem
    {
        public AirportVisualizationItem(IAirport airport)
        {
            Airport = airport; 
        }

        public IAirport Airport { get; }

        /// <summary>
        /// A null airport yields a null coordinate rather than an exception.
        /// </summary>
        public ICoordinate DisplayCoordinate => Airport?.Position;

        public string DisplayName
        {
            get
            {
                try
                {
                    // Null values become empty text in the interpolation. For example, a null
                    // airport gives "Airport ICAO: , Airport IATA: , Airport Name: ".
                    return $"Airport ICAO: {Airport?.Identifier}, Airport IATA: {Airport?.IATA}, Airport Name: {Airport?.Name}";
                }
                catch (Exception ex)
                {
                    ASLogManager.Instance.GetLogger(typeof(AirportVisualizationItem)).DebugFormat($"Error getting display name for airport visualization item{Environment.NewLine}{ex.ToString()}");
                    // The error is only logged at debug level and is then rethrown unchanged to
                    // the caller.
                    throw;
                }
            }
        }

        public string AdditionalDisplayInfo { get; set; }
    }
}
