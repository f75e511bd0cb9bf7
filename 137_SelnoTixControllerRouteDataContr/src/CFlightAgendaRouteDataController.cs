/*
 * Route data controller built from a user alone; its constructor passes no flight data controller
 * or feature settings to the base.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Controller.RouteDataController
{
    public class CFlightAgendaRouteDataController : CRouteDataController
    {
        /// <summary>
        /// Only the user reaches the base class, so members that would read the flight
        /// specification have no flight data controller to draw on.
        /// </summary>
        public CFlightAgendaRouteDataController(IUser user) : base(user)
        {
        }

        public override IAirport DepartureAirport => throw new NotImplementedException();

        /// <summary>
        /// This getter-only auto-property is never assigned, so it always returns null, as does
        /// DestinationRunway.
        /// </summary>
        public override ERunway DepartureRunway { get; }

        public override IAirport DestinationAirport => throw new NotImplementedException();

        public override ERunway DestinationRunway { get; }

        /// <summary>
        /// Never assigned here, so the flight level read from this controller is always 0.
        /// </summary>
        public override int Flightlevel { get; }

        public override void SetFlightlevel(int newFlightlevel)
        {
            throw new NotImplementedException();
        }

        public override int? MelMaxFlightlevel => throw new NotImplementedException();

        public override string WhereDoTheRoutesGoTo => throw new NotImplementedException();

        public override DateTime DepartureTime => throw new NotImplementedException();

        public override EFlightRoute SelectedRoute => throw new NotImplementedException();

        internal override void FlightDataController_RouteChanged(object sender, EventArgs e)
        {
            throw new NotImplementedException();
        }

        public override IFlightRouteController FlightRouteController
        {
            get { throw new NotImplementedException(); }
        }

        public override int GetDefaultProcedureTabIndex()
        {
            throw new NotImplementedException();
        }

        public override IEFlightRules GetFlightRules()
        {
            throw new NotImplementedException();
        }

        protected override SpecificRouteType GetSpecificRouteType()
        {
            throw new NotImplementedException();
        }

        internal override void RaiseRouteChangedEvent(EFlightRoute route)
        {
            throw new NotImplementedException();
        }
    }
}
