using SelnoTix.Business.Configuration.Model;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASRoute.Mediator;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;
using ASInterfaces.UserInterfaces;
using System;
using System.Linq;

namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// Route data controller for the leg to the second alternate airport; every airport, runway,
    /// level and route it exposes is read for SpecificRouteType.Alternate2.
    /// </summary>
    public class CAlternate2RouteDataController : CRouteDataController
    {
        public CAlternate2RouteDataController(IUser user, CFlightDataController flightDataController, FeaturesSettings settings) : base(user, flightDataController, settings)
        {
            // The handler is attached for the controller's lifetime and filters by route type, so
            // events for other legs reach it and are ignored.
            FlightDataController.RouteChanged += FlightDataController_RouteChanged;
        }

        internal override void FlightDataController_RouteChanged(object sender, EventArgs e)
        {
            // A null or differently typed argument is treated as a contract break and throws
            // rather than being skipped.
            RouteChangedEventArgs args = e as RouteChangedEventArgs;
            if (args == null)
            {
                throw new ArgumentNullException("The route changed argument is missing or not of type RouteChangedEventArgs");
            }
            // Only Alternate2 changes are re-raised; other route types stay silent here.
            if (args.RouteType.Equals(SpecificRouteType.Alternate2))
            {
                RaiseRouteChangedEvent(args.Route, args.RouteType);
            }
        }

        /// <summary>
        /// Gets the flight route controller for the specific route type.
        /// </summary>
        public override IFlightRouteController FlightRouteController => (FlightSpecification as EFlightSpecification)?.ALT2FlightRouteController;

        /// <summary>
        /// Gets the current flight rules for the specific route type.
        /// Switches to a mixed VFR/IFR flight rule when the destination airport's IFR capability differs from the flight rules.
        /// </summary>
        /// <returns>A flight rule implementation for the Alternate 2 route</returns>
        public override IEFlightRules GetFlightRules()
        {
            IEFlightRules flightRules = EFlightRule.GetFlightRules(GetSpecificRouteType(), FlightSpecification);

            // A VFR rule into an airport that supports IFR becomes a VFR-then-IFR rule, keeping
            // the original speed.
            if (flightRules is EVisualFlightRules && DestinationAirport != null && DestinationAirport.IFR)
            {
                int speed = flightRules.Speed;
                flightRules = new VFRThenIFRFlightRule
                {Speed = speed};
            }

            // An IFR rule into an airport without IFR capability becomes an IFR-then-VFR rule,
            // keeping the original speed.
            if (flightRules is EInstrumentalFlightRules && DestinationAirport != null && !(DestinationAirport.IFR))
            {
                int speed = flightRules.Speed;
                flightRules = new IFRThenVFRFlightRule
                {Speed = speed};
            }
            // The Alternate2 level is applied after any rule swap so the replacement rule also
            // carries it.
            flightRules.Flightlevel = Flightlevel;
            return flightRules;
        }

        protected override SpecificRouteType GetSpecificRouteType()
        {
            return SpecificRouteType.Alternate2;
        }

        internal override void RaiseRouteChangedEvent(EFlightRoute route)
        {
            RaiseRouteChangedEvent(route, SpecificRouteType.Alternate2);
        }

        /// <summary>
        /// Gets the specific route type's departure airport.
        /// </summary>
        public override IAirport DepartureAirport
        {
            get
            {
                // Returns null instead of throwing while no flight specification is loaded.
                if (FlightDataController.FlightSpec == null) return null;
                return FlightRouteExtensionMethods.DepartureAirport(FlightDataController.FlightSpec, SpecificRouteType.Alternate2) as EAirport;
            }
        }

        /// <summary>
        /// Gets the departure runway.
        /// </summary>
        public override ERunway DepartureRunway
        {
            get
            {
                if (FlightDataController.FlightSpec == null) return null;
                // The cast requires the flight specification to implement IEFlightSpecification;
                // any other type throws InvalidCastException.
                return FlightRouteExtensionMethods.DepartureRunway(FlightDataController.FlightSpec, SpecificRouteType.Alternate2);
            }
        }

        /// <summary>
        /// Gets the specific route type's destination airport.
        /// </summary>
        public override IAirport DestinationAirport => FlightRouteExtensionMethods.DestinationAirport(FlightDataController.FlightSpec, SpecificRouteType.Alternate2) as EAirport;

        /// <summary>
        /// Gets the destination runway.
        /// </summary>
        public override ERunway DestinationRunway
        {
            get
            {
                // Only the controller is null-checked here, so a missing flight specification is
                // not guarded as it is in DepartureRunway.
                if (FlightDataController == null) return null;
                return FlightRouteExtensionMethods.DestinationRunway(FlightDataController.FlightSpec, SpecificRouteType.Alternate2);
            }
        }

        /// <summary>
        /// Gets the flight level for the specific route type.
        /// </summary>
        /// <value>
        /// The Alternate 2 flight level.
        /// </value>
        public override int Flightlevel => FlightDataController.FlightSpec.FlightlevelAlt2;

        /// <summary>
        /// Sets FlightSpecification.FlightlevelAlt2 to newFlightlevel if FlightDataController.FlightSpec is not null
        /// </summary>
        /// <param name="newFlightlevel">new flightlevel value.</param>
        public override void SetFlightlevel(int newFlightlevel)
        {
            // The level is recorded as a manual source; when the controller or its flight
            // specification is null, nothing is set.
            FlightDataController?.FlightSpec?.SetFlightLevelAlt2(newFlightlevel, EFlightLevelSource.Manual);
        }

        /// <summary>
        /// Gets the valid maximum flight level.
        /// </summary>
        /// <value>
        /// The MEL maximum flight level.
        /// </value>
        public override int? MelMaxFlightlevel
        {
            get
            {
                // Null at any step of the chain, or no MEL limit, yields null, meaning no MEL cap
                // applies.
                if (FlightDataController == null || FlightDataController.FlightSpec == null ||
                    FlightDataController.FlightSpec.MelSpecification == null ||
                    FlightDataController.FlightSpec.MelSpecification.MaxFlightLevel?.Value == null) return null;
                return FlightDataController.FlightSpec.MelSpecification.MaxFlightLevel.Value;
            }
        }

        /// <summary>
        /// Gets the where do the routes go to string.
        /// </summary>
        public override string WhereDoTheRoutesGoTo => Domain.ASFlight.Ressources.Strings.Flight_Alternate2Airport_FriendlyName;

        /// <summary>
        /// Gets the departure time.
        /// </summary>
        public override DateTime DepartureTime
        {
            get
            {
                // DateTime.MinValue stands for "no time available" when there is no flight
                // specification.
                if (FlightDataController == null || FlightDataController.FlightSpec == null)
                {
                    return DateTime.MinValue;
                }
                //Only check if it is MinValue, since this means it is not set. 
                if (FlightDataController.FlightSpec.EstimatedArrivalTime == DateTime.MinValue)
                {
                    // Without an estimated arrival the scheduled departure time is used; otherwise
                    // the alternate leg starts at the estimated arrival.
                    return FlightDataController.FlightSpec.DepartureTime;
                }
                else
                {
                    return FlightDataController.FlightSpec.EstimatedArrivalTime;
                }
            }
        }

        /// <summary>
        /// Gets the selected route.
        /// </summary>
        public override EFlightRoute SelectedRoute => FlightDataController.SelectedRouteToAlternate2;
    }
}
