/*
 * Holds two fuel quantities that the next-leg lookup fills in whole pounds.
 */
using System;

namespace SelnoTix.Controller.FlightDataController.NextLegFlightList
{
    public class NextLegFuelData
    {
        public Int32 CbDestMinFuel { get; set; }
        public Int32 CbDestActFuel { get; set; }
    }
}
