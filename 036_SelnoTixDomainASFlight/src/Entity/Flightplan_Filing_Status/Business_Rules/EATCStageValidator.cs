/*
 * Abstract base for flight plan filing stage validators. It holds the current stage, which starts
 * at the stage given by the subclass and can be changed only by subclasses. Each subclass defines
 * the allowed transitions and the final stage.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status.Business_Rules
{
	public abstract class EATCStageValidator
	{
		#region private mebers
        private EATCStage m_Stage;
        #endregion
        public EATCStage Stage
        {
            get { return m_Stage; }
            // The protected setter leaves ProceedToStage in subclasses as the way to move the
            // stage.
            protected set { m_Stage = value; }
        }
        
		#region ABSTRACT BASE CLASS FOR FP STAGE VALIDATORS 
		// Concrete implementations hold sequence validation logic for the interactive/non-
		// interactive flavours of FP filing.
        protected EATCStageValidator(EATCStage initialStage)
        {
            m_Stage = initialStage;
        }
        public abstract EATCStage EvaluateStage(List<EATCMessage> messageSequence);
        public abstract bool ProceedToStage(EATCStage nextStage);
        public abstract bool IsFinalStage { get; }
        #endregion
    }
}
