/*
 * Compares fuel values of an initial and a new flight route; comparers come from a factory that
 * takes a calculation log appender.
 */
using SelnoTix.Domain.ASRoute;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Interfaces
{
    public interface IPDPFuelComparer
    {
        IComparePdpRouteValuesResult CompareRouteFuelValues(EFlightRoute initialRoute, EFlightRoute newRoute);
    }

    public interface IPDPFuelComparerFactory
    {
        IPDPFuelComparer CreateFuelComparer(ICalculationLogAppender calculationLogAppender);
    }
}
