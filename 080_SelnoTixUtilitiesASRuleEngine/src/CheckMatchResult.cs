/*
 * Outcome of one rule check, flagging whether empty-value handling decided it.
 */
namespace SelnoTix.Utilities.ASRuleEngine
{
    public class CheckMatchResult
    {
        public bool Result { get; set; }
        public bool IsEmptyCheckResult { get; set; }
    }
}
