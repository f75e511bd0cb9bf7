/*
 * Holds settable ASTime values for each part of a flight's time budget, from taxi and time to
 * destination through contingency, extra, final reserve and both alternates, plus ATC endurance
 * and minimum required time.
 */
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IFlightTimes
    {
        ASTime ATCEndurance { get; set; }

        ASTime ActualTime { get; set; }
        ASTime Alternate1Time { get; set; }
        ASTime Alternate2Time { get; set; }
        ASTime ContingencyTime { get; set; }
        ASTime ExtraTime { get; set; }
        ASTime FinalReserveTime { get; set; }
        ASTime MinimumRequiredTime { get; set; }
        ASTime TaxiTime { get; set; }
        ASTime TimeToDestination { get; set; }
    }
}
