/*
 * Compares total fuel for an initial and a new flight route. A per-minute flow is taken from the
 * initial route's final reserve fuel divided by its final reserve time. The initial total is taxi,
 * trip and contingency fuel plus 120 minutes of that flow. The new route's total is taxi and trip
 * fuel, plus a 5-minute turn allowance at the initial flow, plus 5% contingency on trip and turn
 * fuel, plus 30 minutes of its own final reserve flow. Each step is written to the calculation log
 * in pounds, and both totals go into a ComparePdpRouteValuesResult.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASRoute;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Interfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;
using System;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning.FuelComparers
{
    public class PDPTripContingencyFinalReservesFuelComparer : IPDPFuelComparer
    {
        private readonly ICalculationLogAppender m_CalculationLogAppender;
        public PDPTripContingencyFinalReservesFuelComparer(ICalculationLogAppender calculationLogAppender)
        {
            m_CalculationLogAppender = calculationLogAppender;
        }

        public IComparePdpRouteValuesResult CompareRouteFuelValues(EFlightRoute initialRoute, EFlightRoute newRoute)
        {
            // Computed once from the initial route and reused for the new route's turn fuel, so
            // both totals use the same flow.
            ASMass initialRouteCruiseFuelFlowPerMinute = GetCruiseFuelFlowPerMinute(initialRoute);
            ASMass initialRouteFuelValue = GetInitialRouteFuelValue(initialRoute, initialRouteCruiseFuelFlowPerMinute);

            ASMass newRouteFinalReservesFuelFlowPerMinute = GetFinalReserveFuelFlowPerMinute(newRoute);
            ASMass newRouteFuelValue = GetRouteFuelValue(newRoute, newRouteFinalReservesFuelFlowPerMinute, initialRouteCruiseFuelFlowPerMinute);

            return new ComparePdpRouteValuesResult(initialRouteFuelValue, newRouteFuelValue);
        }

        private ASMass GetCruiseFuelFlowPerMinute(EFlightRoute initialRoute)
        {
            // Example: 2400 lb over 30 minutes gives 80 lb per minute.
            return initialRoute.PDPFuelPackage.FinalReserveFuel / initialRoute.PDPTimePackage.FinalReservesTime.InMinutes();
        }

        private ASMass GetInitialRouteFuelValue(EFlightRoute initialRoute, ASMass cruiseFuelFlowPerMinute)
        {
            m_CalculationLogAppender.AppendFormat("Initial route fuel values: Taxi: {0}, Trip: {1}, Contingency: {2}, ", 
                                                  initialRoute.PDPFuelPackage.TaxiFuel.In(new Pound()), 
                                                  initialRoute.PDPFuelPackage.TripFuel.In(new Pound()), 
                                                  initialRoute.PDPFuelPackage.ContingencyFuel.In(new Pound()));

            ASMass initialRouteFuelValue = initialRoute.PDPFuelPackage.TaxiFuel + 
                                           initialRoute.PDPFuelPackage.TripFuel + 
                                           initialRoute.PDPFuelPackage.ContingencyFuel;

            // Ends, with a newline, the log line started by the previous AppendFormat.
            m_CalculationLogAppender.AppendFormat("Final reserves: {0}{1}", (cruiseFuelFlowPerMinute * 120.0).In(new Pound()), Environment.NewLine);

            // With 80 lb per minute, this adds 9600 lb (80 × 120) to taxi, trip and contingency
            // fuel.
            initialRouteFuelValue += cruiseFuelFlowPerMinute * 120;

            return initialRouteFuelValue;
        }

        private ASMass GetFinalReserveFuelFlowPerMinute(EFlightRoute route)
        {
            return route.PDPFuelPackage.FinalReserveFuel / route.PDPTimePackage.FinalReservesTime.In(new Minute());
        }

        private ASMass GetRouteFuelValue(EFlightRoute route, ASMass finalReserveFuelFlowPerMinute, ASMass cruiseFuelFlowPerMinute)
        {
            double turnFuel = (cruiseFuelFlowPerMinute * 5).In(new Pound());
            // Example: trip fuel of 10000 lb and turn fuel of 400 lb (80 × 5) give (10000 + 400) ×
            // 0.05 = 520 lb.
            double contingencyFuel = (route.PDPFuelPackage.TripFuel.In(new Pound()) + turnFuel) * 0.05;
            double finalReserveFuel = (finalReserveFuelFlowPerMinute * 30).In(new Pound());

            m_CalculationLogAppender.AppendFormat("New route fuel values: Taxi: {0}, Trip: {1}, Contingency: {2}, Final reserves: {3}, Turn fuel (5 min): {4}{5}",
                                                  route.PDPFuelPackage.TaxiFuel.In(new Pound()),
                                                  route.PDPFuelPackage.TripFuel.In(new Pound()),
                                                  contingencyFuel,
                                                  finalReserveFuel,
                                                  (cruiseFuelFlowPerMinute * 5).In(new Pound()),
                                                  Environment.NewLine);

            // Sums the same parts that were logged, turning the pound values back into ASMass so
            // the total stays a mass.
            return route.PDPFuelPackage.TaxiFuel + route.PDPFuelPackage.TripFuel + ASMass.Create(contingencyFuel, new Pound()) +
                   finalReserveFuelFlowPerMinute * 30 + ASMass.Create(turnFuel, new Pound());
        }
    }
}
