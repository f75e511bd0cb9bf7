/*
 * Contract for picking out the search objects that satisfy a rule for one specification.
 */
using System.Collections.Generic;

namespace SelnoTix.Utilities.ASRuleEngine
{
    interface IMatcher<SpecificationType, SearchType>
    {
        IEnumerable<SearchType> GetMatches(SpecificationType specObj);
        IRule<SpecificationType, SearchType> Rule { get; set; }
    }
}
