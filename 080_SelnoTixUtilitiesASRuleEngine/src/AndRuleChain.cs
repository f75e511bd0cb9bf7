/*
 * Passes only when every rule passes, checked in order and stopping at the first failure, and adds
 * each passing rule to the search object's weight.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public class AndRuleChain<SpecificationType, SearchType> : RuleChain<SpecificationType, SearchType>
    {
        public override CheckMatchResult CheckMatch(SpecificationType specObj, SearchType searchObj)
        {
            foreach (var rule in rules)
            {
               
                var checkMatchResult = rule.CheckMatch(specObj, searchObj);
                // The failing rule's own result is returned, so its empty-check flag carries
                // through, while weight added by earlier rules stays.
                if (checkMatchResult.Result == false)
                    return checkMatchResult;
                var matchWeightEnabledEntity = searchObj as IMatchWeightEnabledEntity;
                // Rules passed by empty-value handling add no weight; e.g. three passes, one of
                // them from an empty check, add 2.
                if (matchWeightEnabledEntity != null && !checkMatchResult.IsEmptyCheckResult)
                {
                    matchWeightEnabledEntity.MatchWeight++;
                }
            }
            // An empty chain passes, and the fresh result has no empty flag.
            return new CheckMatchResult { Result = true };
        }
    }
}
