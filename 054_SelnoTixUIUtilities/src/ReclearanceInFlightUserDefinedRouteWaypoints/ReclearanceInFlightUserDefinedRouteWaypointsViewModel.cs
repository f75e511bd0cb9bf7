/*
 * Backs the dialog for an in-flight decision point. The user either searches NAV points by
 * identifier and picks one, or types a latitude and longitude. AreInputsValid checks whichever
 * mode SelectedWaypointSelection names, and GetCoordinate turns the typed text into a coordinate.
 * The search list is not stored but recomputed from the text each time it is read.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GalaSoft.MvvmLight.Command;
using SelnoTix.Controller.FlightDataController;
using NavLookup;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ASNAVSelector;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.UIUtilities.ReclearanceInFlightUserDefinedRouteWaypoints
{
    /// <summary>
    /// The dialog that defines an in-flight decision point: a NAV point found by its identifier in
    /// the NAV data valid at the flight's departure time, or a coordinate in decimal degrees.
    /// The flight view model sets OkCommand and Show.
    /// </summary>
    public class ReclearanceInFlightUserDefinedRouteWaypointsViewModel : ASViewModelBase
    {
        /// <summary>
        /// This may be null, and Waypoints then stays empty.
        /// </summary>
        private readonly CFlightDataController m_flightDataController;
        private bool m_show;
        private RelayCommand m_okCommand;
        /// <summary>
        /// Starts as Waypoint, the enum's zero value, so a new dialog validates against the picked
        /// NAV point.
        /// </summary>
        private WaypointSelection m_selectedWaypointSelection;
        private string m_waypointSearchText;
        private NAVDisplayItem m_selectedWaypoint;
        private string m_latitude;
        private string m_longitude;

        public ReclearanceInFlightUserDefinedRouteWaypointsViewModel(CFlightDataController flightDataController)
        {
            m_flightDataController = flightDataController;
        }

        public bool Show
        {
            get { return m_show; }
            set { m_show = value; RaisePropertyChanged(() => Show); }
        }

        public RelayCommand OkCommand
        {
            get { return m_okCommand; }
            set { m_okCommand = value; RaisePropertyChanged(() => OkCommand); }
        }

        public WaypointSelection SelectedWaypointSelection
        {
            get { return m_selectedWaypointSelection; }
            set { m_selectedWaypointSelection = value; RaisePropertyChanged(() => SelectedWaypointSelection); }
        }

        public string WaypointSearchText
        {
            get { return m_waypointSearchText; }
            set
            {
                m_waypointSearchText = value;
                RaisePropertyChanged(() => WaypointSearchText);
                // Waypoints has no field of its own, so announcing it here makes bound lists read
                // it again for the new text.
                RaisePropertyChanged(() => Waypoints);
            }
        }

        /// <summary>
        /// The NAV points whose identifier is the search text.
        /// </summary>
        public IEnumerable<NAVDisplayItem> Waypoints
        {
            get
            {
                if (string.IsNullOrWhiteSpace(WaypointSearchText) || m_flightDataController == null)
                {
                    return Enumerable.Empty<NAVDisplayItem>();
                }
                // Each read builds a new lookup for the flight's departure time and queries it
                // again.
                var navLookup = new NavLookupService(m_flightDataController.DepartureTime);
                // The text is trimmed and upper-cased first, so " lon " searches for "LON"; ToList
                // fixes the result for the binding.
                return navLookup.GetNavPoint(WaypointSearchText.Trim().ToUpperInvariant()).Select(p => new NAVDisplayItem(p)).ToList();
            }
        }

        public NAVDisplayItem SelectedWaypoint
        {
            get { return m_selectedWaypoint; }
            set { m_selectedWaypoint = value; RaisePropertyChanged(() => SelectedWaypoint); }
        }

        public string Latitude
        {
            get { return m_latitude; }
            set { m_latitude = value; RaisePropertyChanged(() => Latitude); }
        }

        public string Longitude
        {
            get { return m_longitude; }
            set { m_longitude = value; RaisePropertyChanged(() => Longitude); }
        }

        public bool AreInputsValid()
        {
            // Any other selection, Coordinate or its alias PickedOnMap, needs a coordinate that
            // parses.
            if (SelectedWaypointSelection == WaypointSelection.Waypoint)
            {
                return SelectedWaypoint != null;
            }
            return GetCoordinate() != null;
        }

        /// <summary>
        /// The typed coordinate, or null when either value is no number or out of range.
        /// </summary>
        public ICoordinate GetCoordinate()
        {
            double latitude, longitude;
            // Invariant culture with NumberStyles.Float takes a dot as the decimal separator and
            // allows an exponent, but no thousands separator: "47.5" parses, while "47,5" fails.
            // The bounds are inclusive, so 90 and -180 pass while 90.5 fails; null text fails to
            // parse.
            if (!double.TryParse(Latitude, NumberStyles.Float, CultureInfo.InvariantCulture, out latitude)
                || !double.TryParse(Longitude, NumberStyles.Float, CultureInfo.InvariantCulture, out longitude)
                || Math.Abs(latitude) > 90 || Math.Abs(longitude) > 180)
            {
                return null;
            }
            // Passes latitude first, then longitude.
            return new ASSphereCoord2D(latitude, longitude);
        }
    }
}
