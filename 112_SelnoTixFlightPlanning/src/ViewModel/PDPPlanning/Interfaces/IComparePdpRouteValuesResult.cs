/*
 * Reports the total fuel of an initial and a new route, their difference, and an equality flag.
 */
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Interfaces
{
    public interface IComparePdpRouteValuesResult
    {
        bool FuelValuesAreEqual { get; }
        ASMass Difference { get; }
        void SetBuffer(double buffer);
        ASMass InitialRouteTotalFuelValue { get; }
        ASMass NewRouteTotalFuelValue { get; }
    }
}
