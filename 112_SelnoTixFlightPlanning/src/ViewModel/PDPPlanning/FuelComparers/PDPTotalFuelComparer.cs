/*
 * Compares two routes on total fuel alone. It writes each route's PDP total fuel, converted to
 * pounds, to the calculation log, with the initial route first and the new route second. It then
 * returns a result built from the two totals in that same order.
 */
using SelnoTix.Domain.ASRoute;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Interfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning.FuelComparers {
    public class PDPTotalFuelComparer : IPDPFuelComparer{

        private readonly ICalculationLogAppender m_CalculationLogAppender;

        public PDPTotalFuelComparer(ICalculationLogAppender calculationLogAppender) {
            m_CalculationLogAppender = calculationLogAppender;
        }

        public IComparePdpRouteValuesResult CompareRouteFuelValues(EFlightRoute initialRoute, EFlightRoute newRoute) {

            m_CalculationLogAppender.AppendFormat("Initial route fuel values: Total: {0}",
                initialRoute.PDPFuelPackage.TotalFuel.In(new Pound()));
            m_CalculationLogAppender.AppendLine("");
            m_CalculationLogAppender.AppendFormat("New route fuel values: Total: {0}", 
                newRoute.PDPFuelPackage.TotalFuel.In(new Pound()));


            // The pound conversion is only for the log text; the result gets the unconverted
            // ASMass totals.
            return new ComparePdpRouteValuesResult(initialRoute.PDPFuelPackage.TotalFuel, 
                newRoute.PDPFuelPackage.TotalFuel);
        }
    }
}
