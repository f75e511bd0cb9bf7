/*
 * Specializes the route data controller for the destination leg of a flight: each query and update
 * goes to the shared flight data controller's flight specification with the destination route
 * type. The constructor subscribes to that controller's route-changed event, and the handler
 * passes on only destination changes, so listeners of this controller see only destination routes.
 * Most read properties return null, -1 or DateTime.MaxValue when there is no flight data
 * controller.
 */
namespace SelnoTix.Controller.RouteDataController
{
    using SelnoTix.Business.Configuration.Model;
    using SelnoTix.Controller.FlightDataController;
    using SelnoTix.Domain.ASFlight.ExtensionMethods;
    using SelnoTix.Domain.ASFlight.FlightSpecification;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASInterfaces.Enums;
    using SelnoTix.Domain.ASRoute;
    using SelnoTix.Domain.ASRoute.FlightRouteController;
    using SelnoTix.NavigationDatabase.Entity;
    using SelnoTix.NavigationDatabase.Interfaces;
    using System;
    using ASFlightExtensions = SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
    using DSRessources = SelnoTix.Domain.ASFlight.Ressources.Strings;

    public class CDestinationRouteDataController : CRouteDataController
    {
        public CDestinationRouteDataController(
            ASInterfaces.UserInterfaces.IUser user,
            CFlightDataController flightDataController,
            FeaturesSettings settings)
            : base(user, flightDataController, settings)
        {
            // Route changes of every type reach the handler below, which does the filtering.
            FlightDataController.RouteChanged += FlightDataController_RouteChanged;
        }

        internal override void FlightDataController_RouteChanged(object sender, EventArgs e)
        {
            // The pattern match fails both for a null argument and for any other EventArgs type,
            // and both cases throw ArgumentNullException.
            if (!(e is RouteChangedEventArgs args))
            {
                throw new ArgumentNullException("The route changed argument is missing or not of type RouteChangedEventArgs");
            }

            // A change for any other route type is dropped without raising anything.
            if (args.RouteType.Equals(SpecificRouteType.Destination))
            {
                RaiseRouteChangedEvent(args.Route, args.RouteType);
            }
        }

        public override IFlightRouteController FlightRouteController
        {
            get
            {
                // The as-cast gives null when FlightSpecification is null or not an
                // EFlightSpecification, so callers must handle a null route controller.
                return (FlightSpecification as EFlightSpecification)?.DestinationFlightRouteController;
            }
        }

        public override IEFlightRules GetFlightRules()
        {
            // Rules are built for the destination route type, then their flight level is
            // overwritten with this controller's Flightlevel, which is -1 when there is no flight
            // data controller.
            IEFlightRules flightRules = ASFlightExtensions.EFlightRule.GetFlightRules(GetSpecificRouteType(), FlightSpecification);
            flightRules.Flightlevel = Flightlevel;

            return flightRules;
        }

        protected override SpecificRouteType GetSpecificRouteType()
        {
            return SpecificRouteType.Destination;
        }

        internal override void RaiseRouteChangedEvent(EFlightRoute route)
        {
            // This overload fixes the route type, so callers cannot raise this controller's event
            // with a different type.
            RaiseRouteChangedEvent(route, SpecificRouteType.Destination);
        }

        public override IAirport DepartureAirport
        {
            get
            {
                if (FlightDataController == null)
                {
                    return null;
                }

                // The as-cast turns an airport that is not an EAirport into null.
                return FlightRouteExtensionMethods.DepartureAirport(FlightDataController.FlightSpec, SpecificRouteType.Destination) as EAirport;
            }
        }

        public override ERunway DepartureRunway
        {
            get
            {
                if (FlightDataController == null)
                {
                    return null;
                }

                return FlightRouteExtensionMethods.DepartureRunway(FlightDataController.FlightSpec, SpecificRouteType.Destination);
            }
        }

        public override bool IsDestinationRoutes => true;

        public override IAirport DestinationAirport
        {
            get
            {
                if (FlightDataController == null)
                {
                    return null;
                }

                return FlightRouteExtensionMethods.DestinationAirport(FlightDataController.FlightSpec, SpecificRouteType.Destination) as EAirport;
            }
        }

        public override ERunway DestinationRunway
        {
            get
            {
                if (FlightDataController == null)
                {
                    return null;
                }

                return FlightRouteExtensionMethods.DestinationRunway(FlightDataController.FlightSpec, SpecificRouteType.Destination);
            }
        }

        public override int Flightlevel
        {
            get
            {
                if (FlightDataController == null)
                {
                    // -1 stands for no flight level when there is no flight data controller.
                    return -1;
                }
                else
                {
                    return FlightDataController.FlightSpec.Flightlevel;
                }
            }
        }

        public override void SetFlightlevel(int newFlightlevel)
        {
            // Does nothing when the controller or its spec is null, and tags the change as coming
            // from the destination side.
            FlightDataController?.FlightSpec?.SetFlightLevel(newFlightlevel, EFlightLevelSource.Destination);
        }

        public override int? MelMaxFlightlevel
        {
            get
            {
                // The checks run parent first, so each member is read only after its owner is
                // known to be non-null; null means no MEL maximum is known.
                if (FlightDataController == null ||
                    FlightDataController.FlightSpec == null ||
                    FlightDataController.FlightSpec.MelSpecification == null ||
                    FlightDataController.FlightSpec.MelSpecification.MaxFlightLevel == null)
                {
                    return null;
                }

                return FlightDataController.FlightSpec.MelSpecification.MaxFlightLevel.Value;
            }
        }

        public override string WhereDoTheRoutesGoTo => DSRessources.Flight_DestinationAirport_FriendlyName;

        public override DateTime DepartureTime
        {
            get
            {
                if (FlightDataController == null)
                {
                    // DateTime.MaxValue stands for no departure time when there is no controller.
                    return DateTime.MaxValue;
                }

                return FlightDataController.FlightSpec.DepartureTime;
            }
        }

        public override EFlightRoute SelectedRoute
        {
            get
            {
                if (FlightDataController == null)
                {
                    return null;
                }

                // The selected route comes directly from the flight data controller and is not
                // filtered by route type.
                return FlightDataController.SelectedRoute;
            }
        }
    }
}
