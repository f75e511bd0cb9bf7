/*
 * Validates stage transitions for interactive filing. It starts at NotSent and finishes when a
 * reply is received.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status.Business_Rules
{
	public class EInteractiveATCStageValidator : EATCStageValidator
	{
		#region CONCRETE STAGE VALIDATOR FOR INTERACTIVE FP FILING
        public EInteractiveATCStageValidator() : 
            base(EATCStage.StageType.NotSent)
        {
        }
        
        public override EATCStage EvaluateStage(List<EATCMessage> messageSequence)
        {
            // No stage is derived from messages here; callers get null.
            return null;
        }

        public override bool ProceedToStage(EATCStage nextStage)
        {
            // The checks all read the unchanged current stage, so only one applies. The allowed
            // moves are NotSent to Sent, Sent to Replied or Pending, and Pending or Replied back
            // to NotSent. A current stage outside these four accepts any next stage.
            if (this.Stage == EATCStage.StageType.NotSent)
                if (nextStage != EATCStage.StageType.Sent)
                    return false;

            if (this.Stage == EATCStage.StageType.Sent)
                if (nextStage != EATCStage.StageType.Replied && nextStage != EATCStage.StageType.Pending)
                    return false;

            if (this.Stage == EATCStage.StageType.Pending)
                if (nextStage != EATCStage.StageType.NotSent)
                    return false;

            if (this.Stage == EATCStage.StageType.Replied)
                if (nextStage != EATCStage.StageType.NotSent)
                    return false;

            this.Stage = nextStage;
            return true;
        }

        public override bool IsFinalStage
        {
            get
            {
                return (this.Stage == EATCStage.StageType.Replied);
            }
        }
        #endregion
    }
}
