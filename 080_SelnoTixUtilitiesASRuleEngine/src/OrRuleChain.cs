/*
 * Passes on the first rule that passes, in order, adding at most one to the search object's weight
 * per check. An empty chain fails.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public class OrRuleChain<SpecificationType, SearchType> : RuleChain<SpecificationType, SearchType>
    {
        public override CheckMatchResult CheckMatch(SpecificationType specObj, SearchType searchObj)
        {
            foreach (var rule in rules)
            {
                var checkMatchResult =  rule.CheckMatch(specObj, searchObj);
                if (checkMatchResult.Result == true)
                {
                    var matchWeightEnabledEntity = searchObj as IMatchWeightEnabledEntity;
                    // A rule that passed through empty-value handling adds no weight.
                    if (matchWeightEnabledEntity != null && !checkMatchResult.IsEmptyCheckResult)
                    {
                        matchWeightEnabledEntity.MatchWeight++;
                    }
                    // The fresh result drops IsEmptyCheckResult, so a parent chain counts this
                    // pass as a real one.
                    return new CheckMatchResult { Result = true};
                }
            }
            return new CheckMatchResult { Result = false };
        }
    }
}
