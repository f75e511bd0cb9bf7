using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASFlight.Mediator.GridMora
{
    /// <summary>
    /// Grid MORA check of a route to an alternate. The flight log holds climb and descent distances
    /// only for the main route, so here they follow from the alternate route's flight level and the
    /// aircraft's climb and descent rates per nautical mile.
    /// </summary>
    public abstract class MAlternateGridMoraCalculator : MSpecificRouteTypeGridMoraCalculator
    {
        protected MAlternateGridMoraCalculator(EFlightLog flightLog, EFlightSpecification flightSpec, IMGridMoraDataProvider gridMoraDataProvider)
            : base(flightLog, flightSpec, gridMoraDataProvider)
        {
        }

        protected override ASLength CalculateClimbDistance()
        {
            return DistanceForFlightLevel(ClimbRateFeetPerNM);
        }

        /// <summary>
        /// Without a descent rate per NM of the aircraft, the climb rate per NM stands for it.
        /// </summary>
        protected override ASLength CalculateDescentDistance()
        {
            return DistanceForFlightLevel(DescentRateFeetPerNM > 0 ? DescentRateFeetPerNM : ClimbRateFeetPerNM);
        }

        private ASLength DistanceForFlightLevel(double feetPerNM)
        {
            double feet = (Route?.FlightLevel ?? 0) * 100.0;
            return ASLength.Create(new NauticalMile(), feetPerNM > 0 ? feet / feetPerNM : 0);
        }
    }
}
