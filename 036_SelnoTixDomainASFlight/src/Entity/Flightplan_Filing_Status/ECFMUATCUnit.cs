/*
 * ATC unit fixed to the name CFMU and to an AFTN address built once in a static field, so every
 * instance starts from the same address object.
 */
using SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status.Business_Rules;
using SelnoTix.Utility.ASAviationCodes.ICAO;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
    public class ECFMUATCUnit : EATCUnit
    {
        static string s_ATCUnitName = "CFMU";
        static ICAOAFTNAddress s_ATCAddress = new ICAOAFTNAddress("7913");

        public ECFMUATCUnit() : base(s_ATCUnitName, s_ATCAddress)
        {
        }
        
        public override EATCStageValidator CreateStageValidator()
        {
            throw new System.NotSupportedException();
        }

        public override EATCResponseValidator CreateResponseValidator()
        {
            throw new System.NotSupportedException();
        }

        /// <summary>
        /// A Replied stage yields a finished status wrapping the result; any other stage yields an
        /// in-progress status holding only the stage, and the result is dropped.
        /// </summary>
        protected override EATCFilingStatus createFilingStatus(EATCStage stage, EATCFilingResult result)
        {
            if (stage == EATCStage.StageType.Replied)
            {
                return new EATCFinishedFilingStatus(result);
            }

            return new EATCInprogressFilingStatus(stage);
        }

    }
}
