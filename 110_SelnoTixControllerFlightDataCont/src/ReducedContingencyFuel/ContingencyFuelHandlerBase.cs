/*
 * Base for contingency fuel handlers that derive a decision position on the flight path. It holds
 * the flight specification and flight log and exposes them cast to their concrete types.
 * Subclasses supply the decision point, the path fraction and radius, and the airport ordering.
 * GetDecisionPointFromFlightPath picks the route from the log or the specification and asks that
 * polyline for a point at the subclass's center fraction.
 */
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.NavigationDatabase.Interfaces;
using EAircraft = SelnoTix.Domain.Aircraft.EAircraft;
using ASPolyline = SelnoTix.Utility.ASGeometry.Shapes.ASPolyline;
using SelnoTix.Utility.ASGeometry.Primitives;
using System.Collections.Generic;
using EFlightLog = SelnoTix.Domain.ASFlight.FlightLog.EFlightLog;

namespace SelnoTix.Controller.FlightDataController.ReducedContingencyFuel
{
    public abstract class ContingencyFuelHandlerBase
    {
        private IEFlightSpecification m_FlightSpec;
        private IFlightLog m_FlightLog;

        #region Abstract methods
        public abstract ICoordinate GetDecisionPosition();
        public abstract ASPoint GetDecisionPoint();
        protected abstract double GetFlightPathFractionCenterPoint();
        protected abstract double GetFlightPathFractionRadius();
        protected abstract IEnumerable<IAirport> sortAirports(string searchString, IEnumerable<IAirport> airports, ICoordinate refPosition);
        #endregion Abstract methods

        #region Constructor
        protected ContingencyFuelHandlerBase(IEFlightSpecification iFlightSpec, IFlightLog iFlightLog)
        {
            m_FlightSpec = iFlightSpec;
            m_FlightLog = iFlightLog;
        }
        #endregion Constructor

        #region Pass Through Properties
        /// <summary>
        /// The as casts give null when the stored objects are not these concrete types, so callers
        /// have to handle null.
        /// </summary>
        protected EFlightSpecification FlightSpec { get { return m_FlightSpec as EFlightSpecification; } }
        protected EFlightLog FlightLog { get { return m_FlightLog as EFlightLog; } }
        /// <summary>
        /// Null when there is no aircraft state or when its aircraft is not an EAircraft.
        /// </summary>
        protected EAircraft Aircraft { get { return m_FlightSpec.AircraftState != null ? m_FlightSpec.AircraftState.Aircraft as EAircraft : null; } }
        protected ASInterfaces.UserInterfaces.IUser User { get { return m_FlightSpec.User; } }
        #endregion Pass Through Properties

        #region Methods
        protected ASPolyline GetFlightPathAsPolyLine()
        {
            ASPolyline flightPath = null;
            // The flight log's route takes precedence over the specification's route; the result
            // is null when neither exists.
            if (FlightLog != null && FlightLog.Route != null)
            {
                flightPath = FlightLog.Route.FlightPath;
            }
            else if (FlightSpec != null && FlightSpec.FlightRoute != null)
            {
                flightPath = FlightSpec.FlightRoute.FlightPath;
            }
            return flightPath;
        }

        /// <summary>
        /// Returns null when there is no flight path or when the polyline returns no point for the
        /// fraction. It is virtual, so subclasses can replace it.
        /// </summary>
        protected virtual ICoordinate GetDecisionPointFromFlightPath()
        {
            ICoordinate decisionPosition = null;
            ASPolyline flightPath = this.GetFlightPathAsPolyLine();
            if (flightPath == null)
            {
                return decisionPosition;
            }
            ASPoint decisionPoint = flightPath.CalculateIntermediatePoint(this.GetFlightPathFractionCenterPoint());
            if (decisionPoint != null)
            {
                decisionPosition = decisionPoint.Coordinate;
            }

            return decisionPosition;
        }
        #endregion Methods
    }
}
