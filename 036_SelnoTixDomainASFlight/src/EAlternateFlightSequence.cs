/*
 * Flight sequence built from a cruise stage and a landing stage only, so RampEvent and
 * TakeoffEvent on EFlightSequence return null for it unless a takeoff stage is added later.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

using SelnoTix.Domain.ASFlight.FlightPhase;
using SelnoTix.Domain.ASFlight.FlightEvent;

namespace SelnoTix.Domain.ASFlight
{
    public class EAlternateFlightSequence : EFlightSequence
    {
        public EAlternateFlightSequence(            
            ECruiseStageEventSequence cruiseSequence,
            ELandingStageEventSequence landingSequence)
        {
            Add(new EFlightStage(FlightStage.CruiseStage), cruiseSequence);
            Add(new EFlightStage(FlightStage.LandingStage), landingSequence);
        }
    }
}
