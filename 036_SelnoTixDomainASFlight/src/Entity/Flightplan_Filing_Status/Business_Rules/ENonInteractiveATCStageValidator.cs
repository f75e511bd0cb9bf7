/*
 * Validates stage transitions for non-interactive filing, where the Sent stage is final.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status.Business_Rules
{
    public class ENonInteractiveATCStageValidator : EATCStageValidator
    {
        #region CONCRETE STAGE VALIDATOR FOR NON-INTERACTIVE FP FILING
        public ENonInteractiveATCStageValidator() :
            base(EATCStage.StageType.NotSent)
        {
        }
        
        public override EATCStage EvaluateStage(List<EATCMessage> messageSequence)
        {
            return null;
        }

        public override bool ProceedToStage(EATCStage nextStage)
        {
            if (this.Stage == EATCStage.StageType.NotSent)
                if (nextStage != EATCStage.StageType.Sent)
                    return false;

            // From Sent, only Pending or a return to NotSent is accepted. From Pending, only
            // NotSent is accepted.
            if (this.Stage == EATCStage.StageType.Sent)
                if (nextStage != EATCStage.StageType.Pending && nextStage != EATCStage.StageType.NotSent)
                    return false;

            if (this.Stage == EATCStage.StageType.Pending)
                if (nextStage != EATCStage.StageType.NotSent)
                    return false;

            // Replied accepts no further stage.
            if (this.Stage == EATCStage.StageType.Replied)
                return false;

            this.Stage = nextStage;
            return true;
        }

        public override bool IsFinalStage
        {
            get
            {
                return (this.Stage == EATCStage.StageType.Sent);
            }
        }
        #endregion
    }
}
