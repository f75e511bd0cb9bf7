/*
 * Filters a fixed set of search objects against one specification. It runs the assigned rule on
 * each object and keeps those whose result is true, in their original order.
 */
using System.Collections.Generic;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public class ASMatcher<SpecificationType, SearchType> : IMatcher<SpecificationType, SearchType>
    {
        private IEnumerable<SearchType> searchObjects;

        public ASMatcher(IEnumerable<SearchType> searchObjects)
        {
            this.searchObjects = searchObjects;
        }
        public IRule<SpecificationType, SearchType> Rule { get; set; }

        public IEnumerable<SearchType> GetMatches(SpecificationType specObj)
        {
            List<SearchType> matches = new List<SearchType>();
            // Rule must be set before this runs. Rule chains may raise MatchWeight on matching
            // objects, so repeated calls add to the weights.
            foreach (var obj in searchObjects)
            {
                // object matched the spec
                if (this.Rule.CheckMatch(specObj, obj).Result)
                {
                    matches.Add(obj);
                }
            }
            return matches;
        }
    }
}
