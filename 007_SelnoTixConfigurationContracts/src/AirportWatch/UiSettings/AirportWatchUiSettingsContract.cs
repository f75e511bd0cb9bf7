/*
 * Root of the AirportWatch UI settings, combining trail retention, the altitude cap and its filter
 * flag, a zoom level, layer toggles, per-airport runway display and the chosen flight list
 * columns.
 */
using System.Collections.Generic;

namespace SelnoTix.Configuration.Contracts.AirportWatch.UiSettings
{
    public class AirportWatchUiSettingsContract
    {
        public int KeepTrailsInMinutes { get; set; }
        /// <summary>
        /// The property is named like its element type, and C# resolves the bare name to the
        /// property or to the type by context.
        /// </summary>
        public IEnumerable<AirportDisplay> AirportDisplay { get; set; }
        public int MaxAltitudeAircraftDisplay { get; set; }
        public int AircraftGroundDataZoomLevel { get; set; }
        public LayerState Layers { get; set; }
        public bool ApplyMaxAltitudeFilter { get; set; }
        public IEnumerable<FlightListColumn> FlightListShownColumns { get; set; }
    }
}
