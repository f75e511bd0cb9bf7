/*
 * Holds the ordered list of child rules for the And and Or chains; each subclass decides how the
 * results combine.
 */
using System.Collections.Generic;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public abstract class RuleChain<SpecificationType, SearchType> : IRule<SpecificationType, SearchType>
    {
        protected List<IRule<SpecificationType, SearchType>> rules;
        public abstract CheckMatchResult CheckMatch(SpecificationType specObj, SearchType searchObj);

        public RuleChain()
        {
            rules = new List<IRule<SpecificationType, SearchType>>();
        }

        /// <summary>
        /// Rules run in the order they were added. The same rule may be added twice and is then
        /// evaluated twice.
        /// </summary>
        public void AddRule(IRule<SpecificationType, SearchType> rule)
        {
            rules.Add(rule);
        }

        public void ClearRules()
        {
            rules.Clear();
        }
    }
}
