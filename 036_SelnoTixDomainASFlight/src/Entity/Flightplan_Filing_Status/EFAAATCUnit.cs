/*
 * ATC unit fixed to the name FAA and to an AFTN address created once in a static field, so all
 * instances begin with the same address object.
 */
using SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status.Business_Rules;
using SelnoTix.Utility.ASAviationCodes.ICAO;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
    public class EFAAATCUnit : EATCUnit
    {
        static string s_ATCUnitName = "FAA";
        static ICAOAFTNAddress s_ATCAddress = new ICAOAFTNAddress("7914");

        public EFAAATCUnit() : base(s_ATCUnitName, s_ATCAddress)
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
        /// A Replied stage gives a finished status wrapping the result; any other stage gives an
        /// in-progress status holding only that stage, and the result is discarded.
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
