/*
 * Describes a position on a route as a waypoint plus a distance beyond it, measured toward the
 * next waypoint or, when there is none, toward the route's destination airport. Position
 * recomputes the coordinate on every read and throws when the fields are inconsistent. The class
 * also carries a validity flag, a distance along the route and a fuel comparison result for that
 * position.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning
{
    internal class IntermediateRoutePosition
    {
        public IntermediateRoutePosition()
        {
            // New positions count as valid until a caller clears the flag.
            IsValid = true;
        }

        public IMainlogWaypoint RoutePoint { get; set; }

        public IMainlogWaypoint NextPoint { get; set; }

        public double AdditionalMiles { get; set; }

        /// <summary>
        /// A missing RoutePoint, a negative AdditionalMiles, or a positive AdditionalMiles with
        /// neither NextPoint nor Route set all throw instead of returning a coordinate.
        /// </summary>
        public ICoordinate Position
        {
            get
            {
                if (RoutePoint == null)
                {
                    throw new System.Exception("Routepoint can't be null");
                }

                if (AdditionalMiles < 0)
                {
                    throw new System.Exception("Additional miles must be larger than or equal to zero");
                }

                if (AdditionalMiles > 0 && NextPoint == null && Route == null)
                {
                    throw new System.Exception("When additional miles is larger than 0, either NextPoint or Route must be set");
                }

                // With zero additional miles the waypoint's own coordinate is returned unchanged.
                if (AdditionalMiles > 0)
                {
                    var position = new clsPosition(RoutePoint.Position.Coordinate.Latitude, RoutePoint.Position.Coordinate.Longitude);

                    clsPosition nextPosition = null;
                    // NextPoint takes precedence; the destination airport is used only when
                    // NextPoint is null, and the check above guarantees Route is set in that case.
                    if (NextPoint == null)
                    {
                        nextPosition = new clsPosition(Route.DestinationAirport.Airport.Position.Latitude, Route.DestinationAirport.Airport.Position.Longitude);
                    }
                    else
                    {
                        nextPosition = new clsPosition(NextPoint.Position.Coordinate.Latitude, NextPoint.Position.Coordinate.Longitude);
                    }
                    // The point is found from the waypoint toward nextPosition using
                    // AdditionalMiles, then copied into an ASSphereCoord2D.
                    var intermediatePosition = position.FindIntermediateGCPositionByDistance(nextPosition, AdditionalMiles);
                    return new ASSphereCoord2D(intermediatePosition.Latitude, intermediatePosition.Longitude);
                }

                return RoutePoint.Position.Coordinate;
            }
        }

        public bool IsValid { get; set; }

        public EFlightRoute Route { get; set; }

        public double RouteDistanceToPosition { get; set; }

        public Interfaces.IComparePdpRouteValuesResult CompareValue { get; set; }
    }
}
