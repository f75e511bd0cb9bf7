/*
 * Plain data for one flap setting offered for a flight phase and rule set, with SequenceIdx giving
 * its order.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASRWAnalysis.Entity
{
    public class ERunwayAnalysisFlapSetting : IERunwayAnalysisFlapSetting
    {
        public string Key { get; set; }
        public string SettingName { get; set; }
        public int SequenceIdx { get; set; }
        public RunwayAnalysisFlightPhase FlightPhase { get; set; }
        public RWAnalysisRuleSet RuleSet { get; set; }
        public string RuleSetString
        {
            get
            {
                // Only FAA_CIRC maps to "FAA"; every other rule set, the enum default included,
                // maps to "ICAO".
                if (RuleSet == RWAnalysisRuleSet.FAA_CIRC)
                    return "FAA";
                else
                    return "ICAO";
            }
        }
    }
}
