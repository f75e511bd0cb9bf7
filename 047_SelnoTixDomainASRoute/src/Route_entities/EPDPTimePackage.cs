/*
 * Settable pair of ASTime values for final-reserve and trip time.
 */
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASRoute.Route_entities
{
    public class EPDPTimePackage
    {
        public ASTime FinalReservesTime { get; set; }
        public ASTime TripTime { get; set; }
    }
}
