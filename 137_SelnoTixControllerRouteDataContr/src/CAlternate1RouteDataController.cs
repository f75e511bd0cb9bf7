/*
 * Supplies route data for a flight's first alternate leg by reading and writing the Alternate1
 * part of the flight specification held by the shared CFlightDataController. Airports and runways
 * come from FlightRouteExtensionMethods keyed by SpecificRouteType.Alternate1, the flight level
 * from FlightlevelAlt1, and the route controller from ALT1FlightRouteController. The constructor
 * subscribes to the flight data controller's RouteChanged event and re-raises only Alternate1
 * changes. Flight rules are adapted to the destination airport's IFR flag, and this leg's
 * departure time is the main flight's estimated arrival when one is set.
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
    public class CAlternate1RouteDataController : CRouteDataController
    {
        public CAlternate1RouteDataController(IUser user, CFlightDataController flightDataController, FeaturesSettings settings) : base(user, flightDataController, settings)
        {
            // The base constructor must have stored the flight data controller before this line,
            // since FlightDataController is dereferenced here; from now on every route change of
            // any type reaches the handler below.
            this.FlightDataController.RouteChanged += new EventHandler(FlightDataController_RouteChanged);
        }

        #region event handlers
        internal override void FlightDataController_RouteChanged(object sender, EventArgs e)
        {
            RouteChangedEventArgs routeChangedArgs = e as RouteChangedEventArgs;

            // A null e, or arguments of another EventArgs type, both end here, so the sender must
            // always raise RouteChanged with RouteChangedEventArgs.
            if (routeChangedArgs == null)
                throw new ArgumentNullException("The route changed argument is missing or not of type RouteChangedEventArgs");

            // Changes to other route types are ignored, so listeners on this controller hear only
            // about the Alternate1 route.
            if (routeChangedArgs.RouteType.Equals(SpecificRouteType.Alternate1)) {
                RaiseRouteChangedEvent(routeChangedArgs.Route, routeChangedArgs.RouteType);
            }

        }
        #endregion event handlers

        public override IFlightRouteController FlightRouteController
        {
            get
            {
                EFlightSpecification flightSpec = FlightSpecification as EFlightSpecification;

                // Null when the base FlightSpecification is missing or is not an
                // EFlightSpecification.
                if (flightSpec == null)
                    return null;
                return flightSpec.ALT1FlightRouteController;
            }
        }

        /// <summary>
        /// Returns a new instance of IFlightRules
        /// </summary>
        public override IEFlightRules GetFlightRules()
        {
            IEFlightRules result = Domain.ASFlight.Entity.FlightSpecification.EFlightRule.GetFlightRules(this.GetSpecificRouteType(), this.FlightSpecification);
            // A VFR result with an IFR-capable destination becomes a VFR-then-IFR rule, for
            // example VFR at speed 120 to an IFR airport yields VFRThenIFRFlightRule with Speed
            // 120; only the speed is carried over.
            if (result is Domain.ASFlight.Entity.FlightSpecification.FlightRules.EVisualFlightRules && this.DestinationAirport != null && this.DestinationAirport.IFR)
            {
                int tempSpeed = result.Speed;
                result = new Domain.ASFlight.Entity.FlightSpecification.FlightRules.VFRThenIFRFlightRule() { Speed = tempSpeed };
            }
            // The mirror case: IFR rules toward a destination whose IFR flag is false become
            // IFR-then-VFR, again keeping only the speed.
            if (result is Domain.ASFlight.Entity.FlightSpecification.FlightRules.EInstrumentalFlightRules && this.DestinationAirport != null && !this.DestinationAirport.IFR)
            {
                int tempSpeed = result.Speed;
                result = new Domain.ASFlight.Entity.FlightSpecification.FlightRules.IFRThenVFRFlightRule() { Speed = tempSpeed };
            }

            // Whatever rule object was chosen, its level is overwritten with the Alternate1 flight
            // level from the specification.
            result.Flightlevel = this.Flightlevel;
            return result;
        }

        /// <summary>
        /// Returns the underlying SpecificRouteType
        /// </summary>
        protected override SpecificRouteType GetSpecificRouteType()
        {
            return SpecificRouteType.Alternate1;
        }

        internal override void RaiseRouteChangedEvent(EFlightRoute route)
        {
            this.RaiseRouteChangedEvent(route, SpecificRouteType.Alternate1);
        }

        #region Access members
        #region Departure information

        public override IAirport DepartureAirport
        {
            get
            {
                // The "as" cast yields null when the extension returns an IAirport that is not an
                // EAirport.
                EAirport retVal = FlightRouteExtensionMethods.DepartureAirport(FlightDataController.FlightSpec, SpecificRouteType.Alternate1) as EAirport;
                return retVal;
            }
        }

        public override ERunway DepartureRunway
        {
            get
            {
                if (FlightDataController == null)
                    return null;
                return FlightRouteExtensionMethods.DepartureRunway(FlightDataController.FlightSpec, SpecificRouteType.Alternate1);
            }
        }
        #endregion Departure information
        #region Destination information
        public override IAirport DestinationAirport
        {
            get
            {
                EAirport retVal = FlightRouteExtensionMethods.DestinationAirport(FlightDataController.FlightSpec, SpecificRouteType.Alternate1) as EAirport;
                return retVal;
            }
        }

        public override ERunway DestinationRunway
        {
            get
            {
                if (FlightDataController == null)
                    return null;
                return FlightRouteExtensionMethods.DestinationRunway(FlightDataController.FlightSpec, SpecificRouteType.Alternate1);
            }
        }
        #endregion Destination information
        #region Flightlevel
        public override int Flightlevel
        {
            get
            {
                return this.FlightDataController.FlightSpec.FlightlevelAlt1;
            }
        }

        public override void SetFlightlevel(int newFlightlevel)
        {
            // Does nothing when the controller or its specification is null; otherwise records the
            // value as user input.
            FlightDataController?.FlightSpec?.SetFlightLevelAlt1(newFlightlevel, Domain.ASInterfaces.Enums.EFlightLevelSource.UserInput);
        }

        public override int? MelMaxFlightlevel
        {
            get
            {
                // Null when any link in the chain is missing, otherwise the MEL maximum flight
                // level.
                return FlightDataController?.FlightSpec?.MelSpecification?.MaxFlightLevel?.Value;
            }
        }

        #endregion Flightlevel
        #endregion Access members

        #region Labels
        public override string WhereDoTheRoutesGoTo
        {
            get
            {
                return Domain.ASFlight.Ressources.Strings.Flight_Alternate1Airport_FriendlyName;
            }
        }
        #endregion Labels

        public override DateTime DepartureTime
        {
            get
            {
                if (FlightDataController?.FlightSpec == null)
                    return DateTime.MinValue;
                
                // DateTime.MinValue marks an unset arrival; then the flight's own departure time
                // is used, otherwise the alternate leg starts at the estimated arrival, e.g.
                // departure 10:00 and estimated arrival 12:30 give 12:30.
                if (FlightDataController.FlightSpec.EstimatedArrivalTime == DateTime.MinValue)
                    return FlightDataController.FlightSpec.DepartureTime;
                    
                return FlightDataController.FlightSpec.EstimatedArrivalTime;
            }
        }

        /// <summary>
        /// The route chosen for this leg is kept on the flight data controller, not here.
        /// </summary>
        public override EFlightRoute SelectedRoute => FlightDataController.SelectedRouteToAlternate1;
    }
}
