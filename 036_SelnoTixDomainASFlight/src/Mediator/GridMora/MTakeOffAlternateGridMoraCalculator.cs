/*
 * Grid MORA calculator for the take-off alternate route. It keeps the base class's logic and only
 * picks the specification's DALTRoute as its route, supplies the departure time, and reports its
 * own route type and label.
 */
using System;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.GridMora
{
    public class MTakeOffAlternateGridMoraCalculator : MAlternateGridMoraCalculator
    {
        public MTakeOffAlternateGridMoraCalculator(EFlightLog flightLog, EFlightSpecification flightSpec,
            IMGridMoraDataProvider gridMoraDataProvider) : base(flightLog, flightSpec, gridMoraDataProvider)
        {
            this.Route = this.FlightSpec.DALTRoute;
            // Uses the current UTC time as the departure time when no specification is passed.
            this.DepartureTime = flightSpec?.DepartureTime ?? DateTime.UtcNow;
        }

        protected override SpecificRouteType GetRouteType()
        {
            return SpecificRouteType.DaltRoute;
        }

        protected override string GetRouteTypeString()
        {
            return "Route To TakeOff Alternate";
        }
    }
}
