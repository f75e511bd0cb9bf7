/*
 * Supplies route data for the PDP en-route alternate leg, reading the PDP part of the flight
 * specification held by the shared CFlightDataController. Airports and runways are looked up with
 * SpecificRouteType.PDP, the level comes from FlightlevelPDP, and the route controller from
 * PDPFlightRouteController. Unlike the Alternate1 controller, the constructor subscribes to no
 * route-change event, and flight rules are taken as returned by EFlightRule with only the level
 * replaced. Departure time is the flight's planned departure time.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Controller.RouteDataController
{
    public class CPDPRouteDataController : CRouteDataController
    {
        #region Contructors
        /// <summary>
        /// No RouteChanged subscription is made here.
        /// </summary>
        public CPDPRouteDataController(IUser user, CFlightDataController flightDataController, FeaturesSettings settings) : base(user, flightDataController, settings)
        {
        }
        #endregion Contructors

        #region FlightFrame Access members
        #region Departure information
        public override IAirport DepartureAirport
        {
            get
            {
                // Null when the extension returns an IAirport that is not an EAirport.
                EAirport retVal = FlightRouteExtensionMethods.DepartureAirport(FlightDataController.FlightSpec, SpecificRouteType.PDP) as EAirport;
                return retVal;
            }
        }

        public override ERunway DepartureRunway
        {
            get
            {
                // The runway getters check the controller for null; the airport getters do not.
                if (FlightDataController == null)
                    return null;
                return FlightRouteExtensionMethods.DepartureRunway(FlightDataController.FlightSpec, SpecificRouteType.PDP);
            }
        }
        #endregion Departure information

        #region Destination information
        public override IAirport DestinationAirport
        {
            get
            {
                EAirport retVal = FlightRouteExtensionMethods.DestinationAirport(FlightDataController.FlightSpec, SpecificRouteType.PDP) as EAirport;
                return retVal;
            }
        }

        public override ERunway DestinationRunway
        {
            get
            {
                if (FlightDataController == null)
                    return null;
                return FlightRouteExtensionMethods.DestinationRunway(FlightDataController.FlightSpec, SpecificRouteType.PDP);
            }
        }
        #endregion Destination information

        #region Flightlevel
        public override int Flightlevel { get {
                // Reads the specification without null checks, so it needs both the controller and
                // its flight specification to be set.
                return this.FlightDataController.FlightSpec.FlightlevelPDP; }
        }

        public override void SetFlightlevel(int newFlightlevel)
        {
            // Silently skipped when the controller or specification is null; the value is stored
            // as user input.
            FlightDataController?.FlightSpec?.SetFlightLevelPDP(newFlightlevel, EFlightLevelSource.UserInput);
        }

        public override int? MelMaxFlightlevel
        {
            get
            {
                // Each link is checked in turn, so a missing controller, specification, MEL
                // specification or maximum level all give null.
                if (FlightDataController == null || FlightDataController.FlightSpec == null || FlightDataController.FlightSpec.MelSpecification == null || FlightDataController.FlightSpec.MelSpecification.MaxFlightLevel == null)
                    return null;
                return FlightDataController.FlightSpec.MelSpecification.MaxFlightLevel.Value;
            }
        }
        #endregion Flightlevel
        #endregion Flightframe access members
        #region Labels
        public override string WhereDoTheRoutesGoTo
        {
            get
            {
                return SelnoTix.Domain.ASFlight.Ressources.Strings.Flight_PDPAlternateAirport_FriendlyName;
            }
        }
        #endregion Labels
        #region Methodes
        /// <summary>
        /// The PDP leg uses the flight's departure time directly, with no fallback to an estimated
        /// arrival.
        /// </summary>
        public override DateTime DepartureTime => FlightDataController.FlightSpec.DepartureTime;

        /// <summary>
        /// The selected route for this leg is stored on the flight data controller as the PDP
        /// en-route alternate route.
        /// </summary>
        public override EFlightRoute SelectedRoute => FlightDataController.SelectedRouteToPDPEnrouteAlternate;

        #region Event handler
        internal override void FlightDataController_RouteChanged(object sender, EventArgs e)
        {
            throw new NotImplementedException();
        }
        #endregion Event handler

        public override IFlightRouteController FlightRouteController
        {
            get
            {
                // Null when the base FlightSpecification is missing or not an
                // EFlightSpecification.
                EFlightSpecification flightSpec = FlightSpecification as EFlightSpecification;

                if (flightSpec == null)
                    return null;
                return flightSpec.PDPFlightRouteController;
            }
        }

        public override int GetDefaultProcedureTabIndex()
        {
            // Fixed index 1, the same value the RIF destination controller returns.
            return 1;
        }

        /// <summary>
        /// Returns a new instance of IFlightRules
        /// </summary>

        public override IEFlightRules GetFlightRules()
        {
            // No VFR/IFR adjustment against the destination airport is made here, unlike the
            // Alternate1 and take-off alternate controllers.
            IEFlightRules result = Domain.ASFlight.Entity.FlightSpecification.EFlightRule.GetFlightRules(SpecificRouteType.PDP, this.FlightSpecification);
            // The returned rule always carries the PDP flight level.
            result.Flightlevel = this.Flightlevel;
            return result;
        }

        /// <summary>
        /// Returns the underlying SpecificRouteType
        /// </summary>
        protected override SpecificRouteType GetSpecificRouteType()
        {
            return SpecificRouteType.PDP;
        }

        internal override void RaiseRouteChangedEvent(EFlightRoute route)
        {
            // Callers using the single-argument overload get PDP as the route type.
            this.RaiseRouteChangedEvent(route, SpecificRouteType.PDP);
        }
        #endregion Methodes
    }
}
