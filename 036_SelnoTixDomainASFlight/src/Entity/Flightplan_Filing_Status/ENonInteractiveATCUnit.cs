/*
 * An ATC unit variant that treats filing as complete once the plan is sent: it supplies its own
 * stage validator and a plain response validator, and maps each stage to a finished status, an
 * in-progress status or an exception.
 */
using SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status.Business_Rules;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using System;
namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
    public class ENonInteractiveATCUnit : EATCUnit
    {
        public ENonInteractiveATCUnit(String atcName, ICAOAFTNAddress atcAddress)
            : base(atcName, atcAddress)
		{
		}

        public override EATCStageValidator CreateStageValidator()
        {
            return new ENonInteractiveATCStageValidator();
        }

        public override EATCResponseValidator CreateResponseValidator()
        {
            return new EATCResponseValidator();
        }

        protected override EATCFilingStatus createFilingStatus(EATCStage stage, EATCFilingResult result)
		{
			// Sent ends filing here and carries the result, with no reply stage afterwards.
			if (stage == EATCStage.StageType.Sent)
			{
				return new EATCFinishedFilingStatus(result);
            }
            else if (stage == EATCStage.StageType.Replied)
			{
				// Replied is refused with an exception instead of being mapped to a status.
				throw new Exception("Illegal stage for Non-interactive ATC Unit specified");
			}

			// Any other stage yields an in-progress status holding that stage.
			return new EATCInprogressFilingStatus(stage);
        }
    }
}
