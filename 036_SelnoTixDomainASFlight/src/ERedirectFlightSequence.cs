/*
 * Flight sequence that starts with no stages; its event lookups find nothing until stages are
 * added through the inherited Dictionary methods.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

using SelnoTix.Domain.ASFlight.FlightPhase;
using SelnoTix.Domain.ASFlight.FlightEvent;

namespace SelnoTix.Domain.ASFlight
{
    public class ERedirectFlightSequence : EFlightSequence
    {
        public ERedirectFlightSequence()
        {
        }
    }
}
