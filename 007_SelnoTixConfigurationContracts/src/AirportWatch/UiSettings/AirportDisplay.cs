/*
 * Per-airport display entry: a code string plus a sequence of runway states, each a designator and
 * a hide flag.
 */
using System.Collections.Generic;

namespace SelnoTix.Configuration.Contracts.AirportWatch.UiSettings
{
    public class AirportDisplay
    {
        public string Icao { get; set; }
        public IEnumerable<RunwayDisplayState> Runways { get; set; }
    }
}
