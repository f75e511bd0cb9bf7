/*
 * Flight sequence whose constructor stores the takeoff, cruise and landing event sequences, each
 * keyed by an EFlightStage made from its FlightStage value; these are the stages that the
 * EFlightSequence event properties look up.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

using SelnoTix.Domain.ASFlight.FlightPhase;
using SelnoTix.Domain.ASFlight.FlightEvent;

namespace SelnoTix.Domain.ASFlight
{
    public class EBasicFlightSequence : EFlightSequence
    {
        public EBasicFlightSequence(
            ETakeoffEventSequence takeOffSequence,
            ECruiseStageEventSequence cruiseSequence,
            ELandingStageEventSequence landingSequence)
        {
            Add(new EFlightStage(FlightStage.TakeoffStage), takeOffSequence);
            Add(new EFlightStage(FlightStage.CruiseStage), cruiseSequence);
            Add(new EFlightStage(FlightStage.LandingStage), landingSequence);
        }
    }
}
