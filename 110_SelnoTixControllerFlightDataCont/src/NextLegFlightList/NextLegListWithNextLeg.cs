/*
 * Pairs the earliest next leg's fuel data with all next-leg records; both stay null when no flight
 * matches.
 */
using System.Collections.Generic;

namespace SelnoTix.Controller.FlightDataController.NextLegFlightList
{
    public class NextLegListWithNextLeg
    {
        public NextLegFuelData NextLeg;
        public List<string> NextLegList;

        public NextLegListWithNextLeg()
        {
            NextLeg = null;
            NextLegList = null;
        }
    }
}
