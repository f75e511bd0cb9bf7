/*
 * Passes when every item of the search collection also appears in the specification collection,
 * ignoring order and repeats. Spec [1, 2, 3] with search [3, 2] passes, and search [2, 4] fails on
 * 4.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public class SequenceMatchRule<SpecificationType, SearchType> : PropertyRule<SpecificationType, SearchType>
    {
        public SequenceMatchRule(Expression<Func<SpecificationType, object>> specProp, Expression<Func<SearchType, object>> searchProp,
            EmptyAction emptyAction = EmptyAction.FalseOnEitherEmpty, string description = "") : base(specProp, searchProp, emptyAction, description)
        {
        }

        protected override CheckMatchResult OnCheckMatch(object specValue, object searchValue)
        {

            // A null reaching here acts as an empty collection, so an empty search collection
            // passes.
            IEnumerable specCol = (IEnumerable)specValue ?? new object[0];
            IEnumerable searchCol = (IEnumerable)searchValue ?? new object[0];
            ISet<object> specSet = new HashSet<object>();
            foreach (var item in specCol)
            {
                specSet.Add(item);
            }

            foreach (var item in searchCol)
            {
                // Stops at the first search item missing from the spec set.
                if (!specSet.Contains(item))
                {
                    return new CheckMatchResult { Result = false };
                }
            }
            return new CheckMatchResult { Result = true };

        }
    }
}
