/*
 * One flap setting for one flight phase, serving both as an aircraft flap configuration and as a
 * runway-analysis flap setting. Key and phase are fixed at construction, while the sequence index,
 * setting name, ObsCategory and rule set can change afterwards.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.Aircraft_Extension.Flaps
{
    public class EAircraftFlapsConfiguration : IEAircraftFlapsConfiguration, IERunwayAnalysisFlapSetting
    {
        private readonly string m_Key;
        private readonly RunwayAnalysisFlightPhase m_Phase;

        public EAircraftFlapsConfiguration(string key, RunwayAnalysisFlightPhase phase, RWAnalysisRuleSet ruleSet)
        {
            m_Key = key;
            m_Phase = phase;
            RuleSet = ruleSet;
        }

        public string Key
        {
            get { return m_Key; }
        }

        public RunwayAnalysisFlightPhase FlightPhase
        {
            get { return m_Phase; }
        }

        public int SequenceIdx { get; set; }

        public string SettingName { get; set; }

        public string ObsCategory { get; set; }

        public RWAnalysisRuleSet RuleSet { get; set; }

        /// <summary>
        /// Any rule set other than FAA_CIRC, ICAO included, reports as "ICAO".
        /// </summary>
        public string RuleSetString { get { return RuleSet == RWAnalysisRuleSet.FAA_CIRC ? "FAA" : "ICAO"; } }
    }
}
