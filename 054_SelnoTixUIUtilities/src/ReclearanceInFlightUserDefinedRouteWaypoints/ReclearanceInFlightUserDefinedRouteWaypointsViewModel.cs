using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.UIUtilities.ReclearanceInFlightUserDefinedRouteWaypoints
{
    /// <summary>
    /// How the user gives the decision point of an in-flight reclearance: a waypoint of the navigation data, or a
    /// position (typed, or picked on the map, which fills the same latitude and longitude).
    /// </summary>
    public enum WaypointSelection
    {
        Waypoint,
        Coordinate,
        PickedOnMap = Coordinate
    }

    /// <summary>A waypoint of the navigation data as the waypoint list shows it.</summary>
    public class NAVDisplayItem
    {
        public string Identifier { get; set; }

        public string Name { get; set; }

        public ICoordinate Coordinate { get; set; }

        public override string ToString() => string.IsNullOrEmpty(Name) ? Identifier : Identifier + " " + Name;
    }

    /// <summary>
    /// The dialog in which the user adds a decision point of his own to the in-flight reclearance: a waypoint found
    /// by its identifier in the navigation data valid at the flight's departure, or a latitude and longitude in
    /// decimal degrees (north and east positive). The flight view model sets the OK command and reads the choice.
    /// </summary>
    public class ReclearanceInFlightUserDefinedRouteWaypointsViewModel : ViewModelBase
    {
        private readonly CFlightDataController m_FlightDataController;
        private bool m_Show;
        private WaypointSelection m_SelectedWaypointSelection;
        private string m_Latitude;
        private string m_Longitude;
        private string m_WaypointSearchText;
        private List<NAVDisplayItem> m_Waypoints = new List<NAVDisplayItem>();
        private NAVDisplayItem m_SelectedWaypoint;

        public ReclearanceInFlightUserDefinedRouteWaypointsViewModel(CFlightDataController flightDataController)
        {
            m_FlightDataController = flightDataController;
            CancelCommand = new RelayCommand(() => Show = false);
        }

        public bool Show
        {
            get => m_Show;
            set => Set(ref m_Show, value);
        }

        public RelayCommand OkCommand { get; set; }

        public RelayCommand CancelCommand { get; }

        public WaypointSelection SelectedWaypointSelection
        {
            get => m_SelectedWaypointSelection;
            set => Set(ref m_SelectedWaypointSelection, value);
        }

        public string Latitude
        {
            get => m_Latitude;
            set => Set(ref m_Latitude, value);
        }

        public string Longitude
        {
            get => m_Longitude;
            set => Set(ref m_Longitude, value);
        }

        /// <summary>The identifier typed in the waypoint box; the waypoints of that identifier are looked up.</summary>
        public string WaypointSearchText
        {
            get => m_WaypointSearchText;
            set
            {
                if (Set(ref m_WaypointSearchText, value))
                {
                    Waypoints = FindWaypoints(value);
                    SelectedWaypoint = Waypoints.FirstOrDefault();
                }
            }
        }

        public List<NAVDisplayItem> Waypoints
        {
            get => m_Waypoints;
            private set => Set(ref m_Waypoints, value);
        }

        public NAVDisplayItem SelectedWaypoint
        {
            get => m_SelectedWaypoint;
            set => Set(ref m_SelectedWaypoint, value);
        }

        public bool AreInputsValid()
        {
            return SelectedWaypointSelection == WaypointSelection.Waypoint ? SelectedWaypoint != null : GetCoordinate() != null;
        }

        /// <summary>The typed position; null when either value is missing or outside its range.</summary>
        public ICoordinate GetCoordinate()
        {
            if (!double.TryParse(Latitude, NumberStyles.Float, CultureInfo.InvariantCulture, out double latitude)
                || !double.TryParse(Longitude, NumberStyles.Float, CultureInfo.InvariantCulture, out double longitude)
                || Math.Abs(latitude) > 90 || Math.Abs(longitude) > 180)
            {
                return null;
            }
            return new ASSphereCoord2D(latitude, longitude);
        }

        private List<NAVDisplayItem> FindWaypoints(string identifier)
        {
            if (string.IsNullOrWhiteSpace(identifier) || m_FlightDataController?.FlightSpec == null)
                return new List<NAVDisplayItem>();

            IPPS8NavLookupService navLookup = global::NavLookup.NavLookupService.Instance(m_FlightDataController.FlightSpec.DepartureTime, m_FlightDataController.User);
            return navLookup.GetNavPoint(identifier.Trim().ToUpperInvariant())
                .Select(point => new NAVDisplayItem { Identifier = point.Identifier, Name = point.Name, Coordinate = new ASSphereCoord2D(point.Lat, point.Lon) })
                .ToList();
        }
    }
}
