/*
 * Flat set of FlightWatch map toggles: base map, FIR, navigation, user icon, waypoint and
 * great-circle flags, two minimum zoom levels, a nested layer state, and five SWX layers, each
 * with an enabled flag and a separate settings object.
 */
namespace SelnoTix.Configuration.Contracts.FlightWatch.UiSettings
{
    public class UiSettingState
    {
        public bool ShowInactiveAircrafts { get; set; }
        public bool ShowMapTiles { get; set; }
        public bool ShowFirBorders { get; set; }
        public bool ShowFirNames { get; set; }
        public bool ShowFir { get; set; }
        public bool ShowNav { get; set; }
        public bool ShowUserDefinedIcons { get; set; }
        public bool ShowWaypoints { get; set; }
        public bool ShowWaypointLabels { get; set; }
        /// <summary>
        /// Both minimum zoom levels are plain ints and are not checked against any zoom range.
        /// </summary>
        public int WaypointsMinZoomLevel { get; set; }
        public int WaypointLabelsMinZoomLevel { get; set; }
        public bool ShowGreatCircle { get; set; }
        public RainviewerState Rainviewer { get; set; }
        /// <summary>
        /// Each Swx Enabled flag pairs with the Swx Settings object of the same layer below; the
        /// two are independent, so a layer can be disabled while its settings are still kept.
        /// </summary>
        public bool SwxJetStreamsEnabled { get; set; }
        public bool SwxCloudAreasEnabled { get; set; }
        public bool SwxCatAreasEnabled { get; set; }
        public bool SwxTropopauseEnabled { get; set; }
        public bool SwxVtsEnabled { get; set; }
        /// <summary>
        /// Settings objects stay null unless assigned, even when the matching flag is true.
        /// </summary>
        public SwxLayerSettings SwxJetStreamsSettings { get; set; }
        public SwxLayerSettings SwxCloudAreasSettings { get; set; }
        public SwxLayerSettings SwxCatAreasSettings { get; set; }
        public SwxLayerSettings SwxTropopauseSettings { get; set; }
        public SwxLayerSettings SwxVtsSettings { get; set; }
    }
}
