/*
 * Finds candidate en-route alternate airports around a decision point taken at fraction 0.75 along
 * the flight path, within a radius of one fifth of the path length, and returns them nearest
 * first. Each public search first checks the flight specification and aircraft. It then derives
 * the radius and decision point from the base-class flight path polyline and queries a lazily
 * created airport manager, either spatially by search string or within a caller-supplied list.
 * Finally it removes the departure and destination airports and sorts by distance to the decision
 * point. The variants without a runway filter differ only by passing a zero minimum runway length.
 */
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.Airport;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Primitives;

using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.FlightLog;

namespace SelnoTix.Controller.FlightDataController.ReducedContingencyFuel
{
    public class ERAHandler : ContingencyFuelHandlerBase, IEERAHandler, IEFlightDataFillerHandler
    {
        /// <summary>
        /// Fraction along the flight path polyline where the decision point is taken;
        /// GetDecisionPoint reads this constant directly rather than through the override.
        /// </summary>
        protected static readonly double ERA_FRACTION_CENTER_POINT = 0.75;
        /// <summary>
        /// Fraction of the flight path length used as the search radius, e.g. a path of length 1000
        /// gives a radius of 200 in the same units.
        /// </summary>
        protected static readonly double ERA_FRACTION_RADIUS = 0.2;

        private static readonly ASLog s_log = ASLogManager.Instance.GetLogger(typeof(ERAHandler));

        private AirportManager m_AirportManagerInstance;
        /// <summary>
        /// Created on first access and then cached, so the departure time and user read at that
        /// moment stay in effect for this handler's lifetime.
        /// </summary>
        private AirportManager AirportManagerInstance
        {
            get
            {
                if (m_AirportManagerInstance == null)
                {
                    m_AirportManagerInstance = AirportManager.GetInstance(FlightSpec.DepartureTime, User);
                }

                return m_AirportManagerInstance;
            }
        }

        public ERAHandler( IEFlightSpecification iFlightSpec, EFlightLog iFlightLog = null)
            : base(iFlightSpec, iFlightLog)
        {}

        //Overall get era airport call
        public IEnumerable<IAirport> GetERAAirports(string searchString)
        {
            IEnumerable<IAirport> airports = new List<IAirport>();

            // Without a flight specification or aircraft there is no path or runway requirement,
            // so an empty list is returned rather than null.
            if (FlightSpec == null || Aircraft == null)
            {
                return airports;
            }

            // Both values come from GetFlightPathAsPolyLine; with no path the radius is 0 and the
            // point null, and either case yields the empty list below.
            double searchRadius = GetSearchRadius();
            ASPoint decisionPoint = GetDecisionPoint();

            if ((searchRadius == 0) || (decisionPoint == null))
            {
                return airports;
            }

            using (var t = s_log.GetTimer("Getting ERA airports"))
            {
                // The aircraft type's minimum runway length is handed to the spatial search as its
                // runway limit.
                airports = AirportManagerInstance.GetAirportsFromSpatialSearch(searchString, decisionPoint, searchRadius, Aircraft.Type.MinRunwayLength);

                t.PrintInterMediatePoint("Controller search done");

                List<IAirport> airportToRemove = new List<IAirport>();
                airportToRemove.Add(FlightSpec.DepartureAirport);
                airportToRemove.Add(FlightSpec.DestinationAirport);
                // Except drops both airports by their default equality and also removes
                // duplicates; like the sort it is deferred, so it runs when the caller enumerates
                // the result, after the timer has been disposed.
                airports = airports.Except(airportToRemove);

                // The search string is passed on, but this class's sort ranks only by distance to
                // the decision point.
                return sortAirports(searchString, airports, decisionPoint.Coordinate);
            }
        }
        
        public IEnumerable<IAirport> GetERAAirports_NoRunwayLengthFilter(string searchString)
        {
            IEnumerable<IAirport> airports = new List<IAirport>();

            if (FlightSpec == null || Aircraft == null)
            {
                return airports;
            }

            double searchRadius = GetSearchRadius();
            ASPoint decisionPoint = GetDecisionPoint();

            if ((searchRadius == 0) || (decisionPoint == null))
            {
                return airports;
            }

            using (var t = s_log.GetTimer("Getting ERA airports"))
            {
                // A zero minimum runway length is the only difference from GetERAAirports.
                airports = AirportManagerInstance.GetAirportsFromSpatialSearch(searchString, decisionPoint, searchRadius, ASLength.Zero);

                t.PrintInterMediatePoint("Controller search done");

                List<IAirport> airportToRemove = new List<IAirport>();
                airportToRemove.Add(FlightSpec.DepartureAirport);
                airportToRemove.Add(FlightSpec.DestinationAirport);
                airports = airports.Except(airportToRemove);

                return sortAirports(searchString, airports, decisionPoint.Coordinate);
            }
        }

        public IEnumerable<IAirport> GetUserERAAirports(List<IAirport> airportList)
        {
            IEnumerable<IAirport> airports = new List<IAirport>();

            if (FlightSpec == null || Aircraft == null)
            {
                return airports;
            }

            double searchRadius = GetSearchRadius();
            ASPoint decisionPoint = GetDecisionPoint();

            if ((searchRadius == 0) || (decisionPoint == null))
            {
                return airports;
            }

            using (var t = s_log.GetTimer("Getting User ERA airports"))
            {
                // Searches only within the caller's list, using the same decision point, radius
                // and runway limit as the spatial search.
                airports = AirportManagerInstance.GetAirportsFromUserERASearch(airportList, decisionPoint, searchRadius, Aircraft.Type.MinRunwayLength);

                t.PrintInterMediatePoint("Controller search done");

                List<IAirport> airportToRemove = new List<IAirport>();
                airportToRemove.Add(FlightSpec.DepartureAirport);
                airportToRemove.Add(FlightSpec.DestinationAirport);
                airports = airports.Except(airportToRemove);

                // No search string exists for a user list, so null is passed; this sort ignores it
                // anyway.
                return sortAirports(null, airports, decisionPoint.Coordinate);
            }
        }

        public IEnumerable<IAirport> GetUserERAAirports_NoRunwayLengthFilter(List<IAirport> airportList)
        {
            IEnumerable<IAirport> airports = new List<IAirport>();

            if (FlightSpec == null || Aircraft == null)
            {
                return airports;
            }

            double searchRadius = GetSearchRadius();
            ASPoint decisionPoint = GetDecisionPoint();

            if ((searchRadius == 0) || (decisionPoint == null))
            {
                return airports;
            }

            using (var t = s_log.GetTimer("Getting User ERA airports"))
            {
                // Zero runway length, otherwise identical to GetUserERAAirports.
                airports = AirportManagerInstance.GetAirportsFromUserERASearch(airportList, decisionPoint, searchRadius, ASLength.Zero);

                t.PrintInterMediatePoint("Controller search done");

                List<IAirport> airportToRemove = new List<IAirport>();
                airportToRemove.Add(FlightSpec.DepartureAirport);
                airportToRemove.Add(FlightSpec.DestinationAirport);
                airports = airports.Except(airportToRemove);

                return sortAirports(null, airports, decisionPoint.Coordinate);
            }
        }

        //Modifications to the base functions
        protected override double GetFlightPathFractionCenterPoint()
        {
            return ERA_FRACTION_CENTER_POINT;
        }

        protected override double GetFlightPathFractionRadius()
        {
            return ERA_FRACTION_RADIUS;
        }

        public override ICoordinate GetDecisionPosition()
        {
            // Stays null when no flight path exists, so callers must handle a missing decision
            // position.
            ICoordinate decisionPosition = null;
            ASPoint decisionPoint = GetDecisionPoint();
            if (decisionPoint != null)
            {
                decisionPosition = decisionPoint.Coordinate;
            }
            return decisionPosition;
        }

        public override ASPoint GetDecisionPoint()
        {
            ASPoint decisionPoint = null;
            //Get the fraction last center-point
            ASPolyline flightpath = GetFlightPathAsPolyLine();
            if (flightpath == null) { return decisionPoint; }
            // Point at fraction 0.75 along the polyline, the centre of the circular search area.
            decisionPoint = flightpath.CalculateIntermediatePoint(ERA_FRACTION_CENTER_POINT);
            return decisionPoint;
        }

        private double GetSearchRadius()
        {
            double searchRadius = 0.0;
            ASPolyline flightpath = GetFlightPathAsPolyLine();
            if (flightpath == null) { return searchRadius; }
            // Uses the overridable fraction, so a subclass changing it alters the radius but not
            // the decision point, which reads the constant.
            searchRadius = flightpath.Length * GetFlightPathFractionRadius();
                                   
            return searchRadius;
        }

        protected override IEnumerable<IAirport> sortAirports(string searchString, IEnumerable<IAirport> airports, ICoordinate refPosition)
        {
            // Ascending distance from the reference position; airports 40 and 90 away come out in
            // that order whatever their names.
            return airports.OrderBy(airport => {
                return airport.Position.CalcDistanceTo(refPosition);
            });
        }

    }
}
