/*
 * Root of the FlightWatch UI settings, bundling map position, the expanded-view flag, list
 * columns, user icons, tail-to-icon mappings, layer toggles and a notification timeout.
 */
using System.Collections.Generic;

namespace SelnoTix.Configuration.Contracts.FlightWatch.UiSettings
{
    public class FlightWatchUiSettingsContract
    {
        public MapState MapState { get; set; }
        public bool InExpandedView { get; set; }
        public FlightListsColumns FlightListsColumns { get; set; }
        public IEnumerable<UserDefinedIcon> UserDefinedIcons { get; set; }
        /// <summary>
        /// The timeout is nullable, so an absent value can be told apart from zero.
        /// </summary>
        public int? NotificationTimeoutSeconds { get; set; }
        public IEnumerable<AircraftTailIconMapping> AircraftTailIconMapping { get; set; }
        public UiSettingState SettingsState { get; set; }
    }
}
