/*
 * Builds the fuel comparer chosen by the enum value fixed at construction. Each CreateFuelComparer
 * call returns a new comparer that writes to the log appender passed in. An unsupported value is
 * logged at debug level and then raises ArgumentException instead of returning null.
 */
using System;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning.FuelComparers {

    public class PDPFuelComparerFactory : IPDPFuelComparerFactory{

        private PDPFuelComparers PDPFuelComparerType { get; }

        public PDPFuelComparerFactory(PDPFuelComparers pdpFuelComparerType) {
            PDPFuelComparerType = pdpFuelComparerType;
        }

        public IPDPFuelComparer CreateFuelComparer(ICalculationLogAppender calculationLogAppender) {

            switch (PDPFuelComparerType) {
                case PDPFuelComparers.TotalFuel:
                    return new PDPTotalFuelComparer(calculationLogAppender);

                case PDPFuelComparers.TripContingencyFinalReservesFuel:
                    return new PDPTripContingencyFinalReservesFuelComparer(calculationLogAppender);
            }

            // Reached by any enum value other than TotalFuel and TripContingencyFinalReservesFuel,
            // because only those two cases return from the switch.
            string msg = string.Format("Unknown PDP Fuel Comparer: {0} ", PDPFuelComparerType);
            ASLogManager.Instance.GetLogger(typeof(PDPFuelComparerFactory)).Debug(msg);
            throw new ArgumentException(msg);

        }
    }
}
