/*
 * Provides the names of the four fuel strategies, built once and cached in a static list.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public class FuelStrategyList
    {

        static List<string> _strategyNameList = new List<string>();

        public static List<string> GetStrategyNameList()
        {
            // The list is filled on first use from throwaway instances, in the same order the
            // factory checks them. Every call returns the same list object, so a caller that
            // clears it causes a refill on the next call.
            if (_strategyNameList.Count() == 0)
            {
                _strategyNameList.Add(new EManualFuelStrategy().Name);
                _strategyNameList.Add(new EMaxFuelStrategy().Name);
                _strategyNameList.Add(new EMinimumRequiredFuelStrategy().Name);
                _strategyNameList.Add(new ENoOpFuelStrategy().Name);
            }

            return _strategyNameList;
        }
    }

}
