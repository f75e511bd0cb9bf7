/*
 * Describes points, segments and a route path for grid MORA checks, plus a record pairing a
 * violating IEGridMora with a flight phase, and three calculators that each choose one route from
 * the flight specification. A GridMoraPoint holds a position, its accumulated distance, its
 * distance from the previous point and a flight level. A GridMoraRouteSegment joins two points and
 * a GridMoraRoutePath wraps resolved route points; both build their SqlGeography on first access
 * and reuse it afterwards. Each calculator constructor sets Route and DepartureTime, using the
 * current UTC time when flightSpec is null.
 */
using System.Collections.Generic;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.GeoUtils;
using SelnoTix.Utility.ASGeometry.GeoUtils.SpatialExtensions;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Domain.ASFlight.Mediator.Validation;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using SelnoTix.Utility.ASGeometry;
using Microsoft.SqlServer.Types;
using System;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.GridMora
{
    public class GridMoraPoint
    {
        /// <summary>
        /// Position, Identifier and AccumulatedDistance are fixed here, while DistanceFromPrevious
        /// and Flightlevel can still be changed after construction.
        /// </summary>
        public GridMoraPoint(string identifier, ISphericalCoordinate position, ASLength accumulatedDistance, ASLength distanceFromPrevious, int flightlevel)
        {
            Identifier = identifier;
            Position = position;
            AccumulatedDistance = accumulatedDistance;
            DistanceFromPrevious = distanceFromPrevious;
            Flightlevel = flightlevel;
        }
        public ISphericalCoordinate Position { get; }
        public string Identifier { get; }
        public ASLength AccumulatedDistance { get; }
        public ASLength DistanceFromPrevious { get; set; }
        public int Flightlevel { get; set; }
    }

    public class GridMoraRoutePath
    {
        public IEnumerable<ResolvedATCRoutePoint> CompleteRoutePath { get; }

        public GridMoraRoutePath(IEnumerable<ResolvedATCRoutePoint> completeRoutePath)
        {
            CompleteRoutePath = completeRoutePath;
        }

        /// <summary>
        /// Holds the path built from CompleteRoutePath, so the spatial conversion runs at most once
        /// per instance.
        /// </summary>
        private SqlGeography _spatialPath;

        public SqlGeography SpatialPath
        {
            get
            {
                // A null point list gives SqlGeography.Null, which is not cached, so this check
                // runs again on every read.
                if (CompleteRoutePath == null)
                {
                    return SqlGeography.Null;
                }
                // Built on the first read and reused, so later changes inside the enumerable are
                // not reflected in the cached geography.
                return _spatialPath ?? (_spatialPath = CompleteRoutePath.GetSpatialPath());
            }
        }
    }

    public class GridMoraRouteSegment
    {
        private ISphericalCoordinate _fromPosition;
        private ISphericalCoordinate _toPosition;
        private SqlGeography _line;

        public GridMoraPoint FromPoint { get; }
        public GridMoraPoint ToPoint { get; }

        public GridMoraRouteSegment(GridMoraPoint fromPoint, GridMoraPoint toPoint)
        {
            FromPoint = fromPoint;
            ToPoint = toPoint;
        }

        public ISphericalCoordinate FromPosition
        {
            // The first Position read from FromPoint is cached, so the segment keeps that
            // coordinate.
            get { return _fromPosition ?? (_fromPosition = FromPoint.Position); }
        }

        public ISphericalCoordinate ToPosition
        {
            get { return _toPosition ?? (_toPosition = ToPoint.Position); }
        }

        public SqlGeography Line
        {
            // The line is built once from the two cached positions and then reused.
            get { return _line ?? (_line = FromPosition.GetSpatialLineTo(ToPosition)); }
        }
    }

    public class GridMoraViolation
    {      
        public IEGridMora ViolatingGridMora { get; }

        public FlightPhaseCode FlightPhase { get; }

        public GridMoraViolation(IEGridMora violatingGridMora, FlightPhaseCode flightPhase)
        {
            ViolatingGridMora = violatingGridMora;
            FlightPhase = flightPhase;
        }
    }

    public class MAlternate1GridMoraCalculator : MAlternateGridMoraCalculator
    {
        public MAlternate1GridMoraCalculator(EFlightLog flightLog, EFlightSpecification flightSpec, IMGridMoraDataProvider gridMoraDataProvider)
            : base(flightLog, flightSpec, gridMoraDataProvider)
        {
            // Alternate 1 evaluates the specification's ALT1Route rather than the main flight
            // route.
            Route = FlightSpec.ALT1Route;
            DepartureTime = flightSpec?.DepartureTime ?? DateTime.UtcNow;
        }
        protected override SpecificRouteType GetRouteType() => SpecificRouteType.Alternate1;
        protected override string GetRouteTypeString() => "Route To Alternate1";
    }

    public class MAlternate2GridMoraCalculator : MAlternateGridMoraCalculator
    {
        public MAlternate2GridMoraCalculator(EFlightLog flightLog, EFlightSpecification flightSpec, IMGridMoraDataProvider gridMoraDataProvider)
            : base(flightLog, flightSpec, gridMoraDataProvider)
        {
            // Alternate 2 evaluates the specification's ALT2Route.
            Route = FlightSpec.ALT2Route;
            DepartureTime = flightSpec?.DepartureTime ?? DateTime.UtcNow;
        }
        protected override SpecificRouteType GetRouteType() => SpecificRouteType.Alternate2;
        protected override string GetRouteTypeString() => "Route To Alternate2";
    }

    public class MDestinationGridMoraCalculator : MSpecificRouteTypeGridMoraCalculator
    {
        public MDestinationGridMoraCalculator(EFlightLog flightLog, EFlightSpecification flightSpec, IMGridMoraDataProvider gridMoraDataProvider)
            : base(flightLog, flightSpec, gridMoraDataProvider)
        {
            // The destination calculator evaluates the main FlightRoute.
            Route = FlightSpec.FlightRoute;
            DepartureTime = flightSpec?.DepartureTime ?? DateTime.UtcNow;
        }
        protected override SpecificRouteType GetRouteType() => SpecificRouteType.Destination;
        protected override string GetRouteTypeString() => "Route To Destination";

        /// <summary>
        /// Uses the climb distance already stored in the flight log instead of working it out from
        /// the route.
        /// </summary>
        protected override ASLength CalculateClimbDistance()
        {
            return FlightLog.ClimbDistance;
        }

        /// <summary>
        /// Likewise uses the descent distance stored in the flight log.
        /// </summary>
        protected override ASLength CalculateDescentDistance()
        {
            return FlightLog.DescentDistance;
        }
    }
}
