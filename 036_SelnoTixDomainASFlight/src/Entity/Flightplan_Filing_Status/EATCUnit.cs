/*
 * Base for an ATC unit that turns a sequence of ATC messages into a filing status. Subclasses
 * supply a stage validator, a response validator and a createFilingStatus factory. EvaluateStatus
 * runs both validators over the same messages and passes the two outcomes to that factory.
 */
using SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status.Business_Rules;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
    public abstract class EATCUnit
    {
        private string m_UnitName;
        private ICAOAFTNAddress m_Address;
        
        public abstract EATCStageValidator CreateStageValidator();
        public abstract EATCResponseValidator CreateResponseValidator();
        protected abstract EATCFilingStatus createFilingStatus(EATCStage stage, EATCFilingResult result);

        protected EATCUnit(string unitName, ICAOAFTNAddress address)
        {
            m_UnitName = unitName;
            m_Address = address;
        }

        public string UnitName
        {
            get { return m_UnitName; }
            set { m_UnitName = value; }
        }

        public ICAOAFTNAddress AFTNAddress
        {
            get { return m_Address; }
            set { m_Address = value; }
        }

        /// <summary>
        /// Arguments are evaluated left to right, so the stage is computed before the response.
        /// Fresh validators are created on every call, and the response is computed even when the
        /// factory then ignores it.
        /// </summary>
        public EATCFilingStatus EvaluateStatus(
            List<EATCMessage> messageSequence
        )
        {
            return createFilingStatus(CreateStageValidator().EvaluateStage(messageSequence),
                CreateResponseValidator().EvaluateStatus(messageSequence));
        }

    }
}
