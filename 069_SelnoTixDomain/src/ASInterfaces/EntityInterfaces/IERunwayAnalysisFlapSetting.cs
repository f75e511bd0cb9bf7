/*
 * A flap setting for one flight phase, with a read-only key, a name, a sequence index, a rule set
 * and the rule set's read-only string form.
 */
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERunwayAnalysisFlapSetting
    {
        string Key { get; }
        string SettingName { get; set; }
        int SequenceIdx { get; set; }
        RunwayAnalysisFlightPhase FlightPhase { get; }
        RWAnalysisRuleSet RuleSet { get; set; }
        string RuleSetString { get; }
    }
}
