/*
 * Compares the total fuel of an initial route with that of a new route through a point on that
 * route (PDP), and bundles that point, its route and the comparison into a request.
 * FuelValuesAreEqual converts both masses to pounds. It counts them as equal only when the new
 * route needs no more fuel and the gap is below a buffer. The buffer is 20 by default and can be
 * changed with SetBuffer.
 */
using System;
using SelnoTix.Domain.ASRoute;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Interfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning
{
    class ComparePdpRouteValuesRequest
    {
        public IntermediateRoutePosition PdpPoint { get; set; }
        public EFlightRoute PdpRoute { get; set; }
        public IComparePdpRouteValuesResult Result { get; set; }
    }

    class ComparePdpRouteValuesResult : IComparePdpRouteValuesResult
    {
        /// <summary>
        /// Compared directly against pound values, so in effect a tolerance in pounds.
        /// </summary>
        private double Buffer = 20;

        public ComparePdpRouteValuesResult(ASMass initialRouteTotalFuelValue, ASMass newRouteTotalFuelValue)
        {
            InitialRouteTotalFuelValue = initialRouteTotalFuelValue;
            NewRouteTotalFuelValue = newRouteTotalFuelValue;
        }

        public void SetBuffer(double buffer)
        {
            Buffer = buffer;
        }

        public bool FuelValuesAreEqual
        {
            get
            {
                var initialFuelRoute = InitialRouteTotalFuelValue.InPounds();
                var newFuelRoute = NewRouteTotalFuelValue.InPounds();
                // Only one direction passes: initial 1000 and new 985 gives true, but initial 985
                // and new 1000 gives false even though the gap is also 15.
                if (initialFuelRoute >= newFuelRoute && Math.Abs(initialFuelRoute - newFuelRoute) < Buffer)
                {
                    return true;
                }

                return false;
            }
        }

        public override string ToString()
        {
            var sorter = new Pound();

            return $"Initial: {InitialRouteTotalFuelValue.In(sorter)} lbs - new: {NewRouteTotalFuelValue.In(sorter)} lbs";
        }

        public ASMass InitialRouteTotalFuelValue { get; }

        public ASMass NewRouteTotalFuelValue { get; }

        /// <summary>
        /// Positive when the new route needs less fuel than the initial route.
        /// </summary>
        public ASMass Difference => InitialRouteTotalFuelValue - NewRouteTotalFuelValue;
    }
}
