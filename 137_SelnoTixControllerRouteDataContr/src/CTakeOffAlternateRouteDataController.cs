/*
 * Supplies route data for the take-off alternate leg, reading the take-off alternate part of the
 * flight specification held by the shared CFlightDataController. Airports and runways are looked
 * up with SpecificRouteType.TakeOffAlternate, the level comes from FlightlevelDAlt and the route
 * controller from DALTFlightRouteController. Flight rules are adapted to the destination airport's
 * IFR flag as for the Alternate1 leg, and the departure time is the flight's planned departure.
 * Its route-change handler forwards every change it receives without filtering by route type.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Controller.RouteDataController
{
    public class CTakeOffAlternateRouteDataController : CRouteDataController
    {
        /// <summary>
        /// Unlike the Alternate1 controller, this constructor does not subscribe to RouteChanged.
        /// </summary>
        public CTakeOffAlternateRouteDataController(IUser user, CFlightDataController flightDataController, FeaturesSettings settings) : base(user, flightDataController, settings)
        {
        }

        #region Access members
        #region Departure information
        public override IAirport DepartureAirport
        {
            get
            {
                // Null when the extension returns an IAirport that is not an EAirport; no null
                // check on the controller is made here.
                EAirport retVal = FlightRouteExtensionMethods.DepartureAirport(FlightDataController.FlightSpec, SpecificRouteType.TakeOffAlternate) as EAirport;
                return retVal;
            }
        }

        public override ERunway DepartureRunway
        {
            get
            {
                // The runway getters return null without a flight data controller.
                if (FlightDataController == null)
                    return null;
                return FlightRouteExtensionMethods.DepartureRunway(FlightDataController.FlightSpec, SpecificRouteType.TakeOffAlternate);
            }
        }
        #endregion Departure information
        #region Destination information
        public override IAirport DestinationAirport
        {
            get
            {
                EAirport retVal = FlightRouteExtensionMethods.DestinationAirport(FlightDataController.FlightSpec, SpecificRouteType.TakeOffAlternate) as EAirport;
                return retVal;
            }
        }

        public override ERunway DestinationRunway
        {
            get
            {
                if (FlightDataController == null)
                    return null;
                return FlightRouteExtensionMethods.DestinationRunway(FlightDataController.FlightSpec, SpecificRouteType.TakeOffAlternate);
            }
        }
        #endregion Destination information
        #region Flightlevel
        public override int Flightlevel
        {
            get
            {
                // Reads the specification without null checks, so both the controller and its
                // specification must be set.
                return this.FlightDataController.FlightSpec.FlightlevelDAlt;
            }
        }

        public override void SetFlightlevel(int newFlightlevel)
        {
            // Skipped when the controller or specification is null; the new level is stored as
            // user input.
            FlightDataController?.FlightSpec?.SetFlightLevelDAlt(newFlightlevel, Domain.ASInterfaces.Enums.EFlightLevelSource.UserInput);
        }

        public override int? MelMaxFlightlevel
        {
            get
            {
                // Any missing link in the chain gives null instead of an exception.
                if (FlightDataController == null || FlightDataController.FlightSpec == null || FlightDataController.FlightSpec.MelSpecification == null || FlightDataController.FlightSpec.MelSpecification.MaxFlightLevel == null)
                    return null;
                return FlightDataController.FlightSpec.MelSpecification.MaxFlightLevel.Value;
            }
        }
        #endregion Flightlevel
        #endregion Access members
        #region Labels
        public override string WhereDoTheRoutesGoTo
        {
            get
            {
                return SelnoTix.Domain.ASFlight.Ressources.Strings.Flight_TakeoffAlternateAirport_FriendlyName;
            }
        }
        #endregion Labels

        /// <summary>
        /// The take-off alternate leg uses the flight's departure time directly.
        /// </summary>
        public override DateTime DepartureTime => FlightDataController.FlightSpec.DepartureTime;

        /// <summary>
        /// The chosen route for this leg is stored on the flight data controller.
        /// </summary>
        public override EFlightRoute SelectedRoute => FlightDataController.SelectedRouteToDAlternate;

        #region Methods
        #region Event handlers
        internal override void FlightDataController_RouteChanged(object sender, EventArgs e)
        {
            RouteChangedEventArgs routeChangedArgs = e as RouteChangedEventArgs;

            // Null or wrongly typed event arguments end in an exception, so senders must use
            // RouteChangedEventArgs.
            if (routeChangedArgs == null)
                throw new ArgumentNullException("The route changed argument is missing or not of type RouteChangedEventArgs");

            // Every change is re-raised with the route type from the arguments, not with
            // TakeOffAlternate, so listeners may receive changes of any route type.
            RaiseRouteChangedEvent(routeChangedArgs.Route, routeChangedArgs.RouteType);
        }

        #endregion Event handlers
        public override IFlightRouteController FlightRouteController
        {
            get
            {
                EFlightSpecification flightSpec = FlightSpecification as EFlightSpecification;

                // Null when FlightSpecification is missing or not an EFlightSpecification.
                if (flightSpec == null)
                    return null;
                return flightSpec.DALTFlightRouteController;
            }
        }

        /// <summary>
        /// Returns a new instance of IFlightRules
        /// </summary>
        public override IEFlightRules GetFlightRules()
        {
            IEFlightRules result = Domain.ASFlight.Entity.FlightSpecification.EFlightRule.GetFlightRules(this.GetSpecificRouteType(), this.FlightSpecification);
            // VFR rules toward an IFR-capable destination become VFR-then-IFR, e.g. VFR at speed
            // 110 gives VFRThenIFRFlightRule with Speed 110; nothing but the speed is copied.
            if (result is Domain.ASFlight.Entity.FlightSpecification.FlightRules.EVisualFlightRules && this.DestinationAirport != null && this.DestinationAirport.IFR)
            {
                int tempSpeed = result.Speed;
                result = new Domain.ASFlight.Entity.FlightSpecification.FlightRules.VFRThenIFRFlightRule() { Speed = tempSpeed };
            }
            // IFR rules toward a destination whose IFR flag is false become IFR-then-VFR, keeping
            // the speed.
            if (result is Domain.ASFlight.Entity.FlightSpecification.FlightRules.EInstrumentalFlightRules && this.DestinationAirport != null && !this.DestinationAirport.IFR)
            {
                int tempSpeed = result.Speed;
                result = new Domain.ASFlight.Entity.FlightSpecification.FlightRules.IFRThenVFRFlightRule() { Speed = tempSpeed };
            }

            // The final rule always carries the take-off alternate flight level.
            result.Flightlevel = this.Flightlevel;
            return result;
        }

        /// <summary>
        /// Returns the underlying SpecificRouteType
        /// </summary>
        protected override SpecificRouteType GetSpecificRouteType()
        {
            return SpecificRouteType.TakeOffAlternate;
        }

        internal override void RaiseRouteChangedEvent(EFlightRoute route)
        {
            // Notifications raised through this overload carry TakeOffAlternate as route type.
            this.RaiseRouteChangedEvent(route, SpecificRouteType.TakeOffAlternate);
        }
        #endregion Methods
    }
}
