/*
 * Plain settable set of flight durations, covering taxi time, time to destination, the alternates,
 * contingency, extra and final reserve times and ATC endurance, which ERWARequest.FlightTimes
 * passes into the analysis alongside the fuel masses.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASRWAnalysis.Adapter
{
    public class FlightTimes : IFlightTimes
    {
        public ASTime ATCEndurance { get; set; }

        public ASTime ActualTime { get; set; }

        public ASTime Alternate1Time { get; set; }

        public ASTime Alternate2Time { get; set; }

        public ASTime ContingencyTime { get; set; }

        public ASTime ExtraTime { get; set; }

        public ASTime FinalReserveTime { get; set; }

        public ASTime MinimumRequiredTime { get; set; }

        public ASTime TaxiTime { get; set; }

        public ASTime TimeToDestination { get; set; }
    }
}
