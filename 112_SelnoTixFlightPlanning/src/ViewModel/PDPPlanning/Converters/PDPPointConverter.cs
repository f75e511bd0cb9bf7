/*
 * Turns mainlog route waypoints into PDPPoint values. The constructor picks a navigation data
 * helper from the most recent valid NAV2 data set for the flight's departure time.
 * ConvertToPDPPoint then looks each waypoint up there by id and position, and falls back to a new
 * EPoint built from the route point's own data when nothing is found. The flight level text is
 * parsed into an integer, and the route index is copied across.
 */
using System;
using ASConfiguration;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Entity;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Converters
{
    public class PDPPointConverter
    {
        public PDPPointConverter(EFlightSpecification flightSpec)
        {
            // Null is rejected here, so the null branch in GetNavDataHelper is never reached from
            // this constructor.
            if (flightSpec == null) throw new ArgumentNullException(nameof(flightSpec));
            NavDataHelper = GetNavDataHelper(flightSpec);
        }

        private NAVDataHelper NavDataHelper {get;}

        private NAVDataHelper GetNavDataHelper(EFlightSpecification flightSpec)
        {
            if (flightSpec == null) return null;
            //use nav2 data to get the waypoints.
            return NAVDataHelper.Instance(EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(flightSpec.DepartureTime, true));
        }

        public PDPPoint ConvertToPDPPoint(IMainlogWaypoint routePoint)
        {
            // The ?? fallback keeps unknown waypoints: the EPoint gets -1 as its first argument,
            // plus the route point's latitude, longitude, id, variation as text, and name.
            var point = NavDataHelper.FindClosestWaypoint(routePoint.WaypointId, new clsPosition(routePoint.Position.Coordinate.Latitude, routePoint.Position.Coordinate.Longitude), false) ?? 
                                                                                                                                                                       new EPoint(-1,
                                                                                                                                                                                  routePoint.Position.Coordinate.Latitude, 
                                                                                                                                                                                  routePoint.Position.Coordinate.Longitude, "", "",
                                                                                                                                                                                  routePoint.WaypointId, "", routePoint.Variation.ToString(),
                                                                                                                                                                                  string.Empty,
                                                                                                                                                                                  routePoint.WaypointName);
            // TryParse leaves 0 on failure, so "350" gives 350, while "FL350", empty or null text
            // gives 0 instead of throwing.
            int.TryParse(routePoint.FlightLevel, out int flightLev);

            return new PDPPoint{Point = point, Flightlevel = flightLev, RoutePointIndex = routePoint.Index};
        }
    }
}
