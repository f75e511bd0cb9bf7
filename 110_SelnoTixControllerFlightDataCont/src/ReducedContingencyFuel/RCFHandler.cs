/*
 * Builds candidate airport lists for reduced contingency fuel planning: RCF airports, a narrower
 * priority subset, and alternates for a chosen RCF airport. Airports come from a lazily created
 * airport manager keyed by the flight's departure time and user. They are optionally filtered by
 * the aircraft's minimum runway length, have the departure and destination removed by identifier,
 * and are ranked by distance from a decision position plus twice the distance to the destination.
 * The decision position is the flight log's RCF waypoint position when that waypoint is found,
 * otherwise the base class's flight-path position.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

using SelnoTix.Controller.FlightDataController.ExtensionMethods;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.Controller.FlightDataController.ReducedContingencyFuel
{
    public class RCFHandler : ContingencyFuelHandlerBase
    {
        protected static readonly double RCF_FRACTION_CENTER_POINT = 0.75;

        /// <summary>
        /// Returned by the radius override for the base class; no search in this class uses a
        /// radius itself.
        /// </summary>
        protected static readonly double RCF_FRACTION_RADIUS = 0.2;

        private static readonly ASLog s_log = ASLogManager.Instance.GetLogger(typeof(RCFHandler));
        private AirportManager m_AirportManagerInstance;
        /// <summary>
        /// Created on first access and cached, so the departure time and user read then stay in
        /// effect for this handler.
        /// </summary>
        private AirportManager AirportManagerInstance
        {
            get
            {
                if (m_AirportManagerInstance == null)
                {
                    m_AirportManagerInstance = AirportManager.GetInstance(FlightSpec.DepartureTime, FlightSpec.User);
                }

                return m_AirportManagerInstance;
            }
        }
 
        #region constructor

        /// <summary>
        /// Unlike the ERA handler, the flight log has no default here; it is read to locate the RCF
        /// waypoint, and a null log is tolerated there.
        /// </summary>
        public RCFHandler(IEFlightSpecification iFlightSpec, IFlightLog iFlightLog)
            : base(iFlightSpec, iFlightLog)
        {
        }

        #endregion

        #region GetAirport Methods

        public IEnumerable<IAirport> GetRCFAirports(string searchString)
        {
            using (var t = s_log.GetTimer("Getting RCF airports"))
            {

                // Empty results are an ObservableCollection, while the normal path returns a
                // sorted LINQ sequence.
                var rcfAirports = new ObservableCollection<IAirport>();

                if (FlightSpec == null || Aircraft == null)
                {
                    return rcfAirports;
                }

                t.PrintInterMediatePoint("GetAirports");

                // A minimum runway length with base value 0 disables the filter; otherwise the
                // airport's longest runway must reach it, e.g. a 2500 minimum keeps a 2500 runway
                // and drops a 2400 one.
                IEnumerable<IAirport> airports = AirportManagerInstance.GetAirports(searchString, false).Values.AsEnumerable().Where(
                    a => Aircraft.Type.MinRunwayLength.BaseValue == 0 || (SelnoTix.Domain.Airport.ConvertExtensionMethods.LongestRunwayLength(a) >= Aircraft.Type.MinRunwayLength)
                    );

                t.PrintInterMediatePoint("Airports retrieved");

                // Departure and destination are matched by identifier, not object equality; the
                // query is deferred, so both are read from FlightSpec when the result is
                // enumerated.
                IEnumerable<IAirport> depAndDestAirports = airports.Where(a => a.Identifier == FlightSpec.DepartureAirport.Identifier || a.Identifier == FlightSpec.DestinationAirport.Identifier);
                airports = airports.Except(depAndDestAirports);

                // Waypoint-based or flight-path decision position; null makes sortAirports fall
                // back to identifier order.
                ICoordinate refPosition = GetDecisionPosition();

                return sortAirports(searchString, airports, refPosition);
            }
        }
        
        public IEnumerable<IAirport> GetRCFAirports_NoRunwayLengthFilter(string searchString)
        {
            using (var t = s_log.GetTimer("Getting RCF airports"))
            {

                if (FlightSpec == null || Aircraft == null)
                {
                    return new ObservableCollection<IAirport>();
                }

                t.PrintInterMediatePoint("GetAirports");

                // No runway filter here; everything else matches GetRCFAirports.
                IEnumerable<IAirport> airports = AirportManagerInstance.GetAirports(searchString, false).Values.AsEnumerable();

                t.PrintInterMediatePoint("Airports retrieved");

                IEnumerable<IAirport> depAndDestAirports = airports.Where(a => a.Identifier == FlightSpec.DepartureAirport.Identifier || a.Identifier == FlightSpec.DestinationAirport.Identifier);
                airports = airports.Except(depAndDestAirports);

                ICoordinate refPosition = GetDecisionPosition();

                return sortAirports(searchString, airports, refPosition);
            }
        }

        public IEnumerable<IAirport> GetPriorityAirports(string searchString)
        {
            IEnumerable<IAirport> airports = new List<IAirport>();
            double refDistance; 
            using (var t = s_log.GetTimer("Getting RCF Priority airports"))
            {

                // Already ranked by sortAirports; the Where filter below keeps that order.
                airports = GetRCFAirports(searchString);
                // GetRCFAirports has already returned an empty collection in this case.
                if (FlightSpec == null)
                {
                    return airports;
                }
                if (String.IsNullOrEmpty(searchString))
                {
                    searchString = "";
                }

                ICoordinate refPosition = GetDecisionPosition();
                ISphericalCoordinate destinationAirportPosition = FlightSpec.DestinationAirport.Position;
                if ((refPosition != null) && (destinationAirportPosition != null))
                {
                    // An airport is kept only if it lies no farther than this distance from both
                    // the decision position and the destination. With 300 between them, an airport
                    // 200 and 250 away stays, while one 100 and 350 away is dropped.
                    refDistance = refPosition.CalcDistanceTo(destinationAirportPosition);
                    // OfType keeps only EAirport instances.
                    return airports.OfType<EAirport>().Where(airport => (airport.Position.CalcDistanceTo(refPosition) <= refDistance)&&(airport.Position.CalcDistanceTo(destinationAirportPosition) <= refDistance));
                }
                else
                {
                    // Without both positions no distance filter is possible, so all airports come
                    // back in identifier order; entries that are not EAirport become null through
                    // the as cast.
                    return (airports.OrderBy(airport => airport.Identifier).Select(airport => airport as EAirport));
                }

            }
        }
        
        public IEnumerable<IAirport> GetPriorityAirports_NoRunwayLengthFilter(string searchString)
        {
            IEnumerable<IAirport> airports = new List<IAirport>();
            double refDistance;
            using (var t = s_log.GetTimer("Getting RCF Priority airports"))
            {

                // Same as GetPriorityAirports, but starting from the list without the runway
                // filter.
                airports = GetRCFAirports_NoRunwayLengthFilter(searchString);
                if (FlightSpec == null)
                {
                    return airports;
                }
                if (String.IsNullOrEmpty(searchString))
                {
                    searchString = "";
                }

                ICoordinate refPosition = GetDecisionPosition();
                ISphericalCoordinate destinationAirportPosition = FlightSpec.DestinationAirport.Position;
                if ((refPosition != null) && (destinationAirportPosition != null))
                {
                    refDistance = refPosition.CalcDistanceTo(destinationAirportPosition);
                    return airports.OfType<EAirport>().Where(airport => (airport.Position.CalcDistanceTo(refPosition) <= refDistance)&&(airport.Position.CalcDistanceTo(destinationAirportPosition) <= refDistance));
                }
                else
                {
                    return (airports.OrderBy(airport => airport.Identifier).Select(airport => airport as EAirport));
                }

            }
        }
        
        public IEnumerable<IAirport> GetRCFAlternates(string searchString, IAirport RCFAirport)
        {
            IEnumerable<IAirport> airports = new List<IAirport>();
            List<IAirport> excludedAirports = new List<IAirport>();

            if (RCFAirport != null)
            {
                // The chosen RCF airport cannot be its own alternate.
                excludedAirports.Add(RCFAirport);
            }

            if (Aircraft == null || FlightSpec == null)
            {
                return airports;
            }

            // Resolved after the null checks. With no RCF airport, this is the decision position.
            ICoordinate referencePosition = GetRCFAlternatesReferencePosition(RCFAirport);

            // Alternates use no runway filter and keep the destination; only the departure and RCF
            // airports are removed below.
            IEnumerable<IAirport> searchAirports = AirportManagerInstance.GetAirports(searchString, false).Values.AsEnumerable();
            excludedAirports.Add(FlightSpec.DepartureAirport);

            // Ranked purely by distance to the reference position, with no destination weighting
            // or search-string tiebreak.
            return searchAirports.Except(excludedAirports).OrderBy(airport => airport.Position.CalcDistanceTo(referencePosition, false));
        }

        /// <summary>
        /// Returns the reference position for sorting alternates
        /// </summary>
        public ICoordinate GetRCFAlternatesReferencePosition(IAirport RCFAirport)
        {
            ICoordinate referencePosition = null;

            if (RCFAirport != null)
            {
                // The RCF airport's own position becomes the reference, so the alternates nearest
                // it come first.
                referencePosition = RCFAirport.Position;
            }
            else
            {
                referencePosition = GetDecisionPosition();
            }

            return referencePosition;
        }
        
        #endregion GetAirportMethods
      
        #region overridden methods
        
        /// <summary>
        /// Sorts the given airports...
        /// 1) based on distance from decision position plus twice the distance to destination
        /// 2) based on search string parameters
        /// 3) based on alphabetical order
        /// </summary>
        protected override IEnumerable<IAirport> sortAirports(string searchString, IEnumerable<IAirport> airports, ICoordinate refPosition)
        {
            if (String.IsNullOrEmpty(searchString))
            {
                searchString = "";
            }
            // Requires FlightSpec and its destination airport; the public callers in this class
            // check FlightSpec first.
            ISphericalCoordinate destinationAirportPosition = FlightSpec.DestinationAirport.Position;
            if ((refPosition != null) && (destinationAirportPosition != null))
            {
                // Destination distance counts twice. Airport A at 100 from the reference and 50
                // from the destination scores 200; B at 40 and 90 scores 220, so A ranks first.
                // Ties go to lower search-match weight, then identifier.
                return airports.OfType<EAirport>().OrderBy(airport => (airport.Position.CalcDistanceTo(refPosition) + 2*airport.Position.CalcDistanceTo(destinationAirportPosition))).ThenBy(airport => airport.SearchStringMatchWeight(searchString)).ThenBy(airport => airport.Identifier);
            }
            else
            {
                // Fallback when either position is missing: identifier order, with the same as
                // cast to EAirport.
                return (airports.OrderBy(airport => airport.Identifier).Select(airport => airport as EAirport));
            }
        }

        public override ICoordinate GetDecisionPosition()
        {
            // Prefers the RCF waypoint's logged position and falls back to the base class's
            // flight-path position; GetDecisionPoint is not used here.
            ICoordinate decPos = GetDecisionPointFromRCFWayPoint();
            if (GetDecisionPointFromRCFWayPoint() == null)
            {
                decPos = GetDecisionPointFromFlightPath();
            }
            return decPos;
        }
               
        public override ASPoint GetDecisionPoint()
        {
            ASPolyline flightPath = GetFlightPathAsPolyLine();
            // Null without a flight path; otherwise the point at fraction 0.75 along it.
            return flightPath == null ? null : flightPath.CalculateIntermediatePoint(GetFlightPathFractionCenterPoint());
        }

        private ICoordinate GetDecisionPointFromRCFWayPoint()
        {
            ISphericalCoordinate rcfWayPointDecisionPoint = null;
            // No log or no RCF waypoint name means no waypoint position, which makes
            // GetDecisionPosition fall back to the flight path.
            if (FlightLog == null)
            {
                return rcfWayPointDecisionPoint;
            }

            if (string.IsNullOrWhiteSpace(FlightSpec.RCFWaypoint))
            {
                return rcfWayPointDecisionPoint;
            }

            bool isWayPointPresent = false;            

            // Waypoint ids are compared with exact string equality; events without a position or
            // waypoint are skipped.
            isWayPointPresent = FlightLog.NavEvents.Any(n => n.NAVPosition != null && n.NAVPosition.WayPoint != null && n.NAVPosition.WayPoint.Id == FlightSpec.RCFWaypoint);

            if (isWayPointPresent)
            {
                // The Any check guarantees First finds a match; with several matching events, the
                // earliest in NavEvents wins.
                rcfWayPointDecisionPoint = FlightLog.NavEvents.Where(n => n.NAVPosition != null && n.NAVPosition.WayPoint != null && n.NAVPosition.WayPoint.Id == FlightSpec.RCFWaypoint).First().Position;
            }

            return rcfWayPointDecisionPoint;
        }
        
        protected override double GetFlightPathFractionCenterPoint()
        {
            return RCF_FRACTION_CENTER_POINT;
        }

        protected override double GetFlightPathFractionRadius()
        {
            return RCF_FRACTION_RADIUS;
        }

        #endregion overridden methods
    }
}
