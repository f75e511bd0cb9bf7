/*
 * Passes when the collection taken from the specification holds an item equal to the single value
 * taken from the search object; spec ["A", "B"] with search "B" passes.
 */
using System;
using System.Collections;
using System.Linq.Expressions;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public class SpecificationSequenceContainsRule<SpecificationType, SearchType> : PropertyRule<SpecificationType, SearchType>
    {
        public SpecificationSequenceContainsRule(Expression<Func<SpecificationType, object>> specProp, Expression<Func<SearchType, object>> searchProp,
            EmptyAction emptyAction = EmptyAction.FalseOnEitherEmpty, string description = "") : 
                base(specProp, searchProp, emptyAction, description) {
        }

        /// <summary>
        /// With TrueOnSearchEmpty, a search value that is a collection with no items passes the
        /// rule. Other cases defer to the base, which returns Continue.
        /// </summary>
        protected override EmptyCheckResult AdditionalEmptyChecks(object specValue, object searchValue)
        {
            IEnumerable searchCol = searchValue as IEnumerable;
            if (searchCol != null && this.emptyAction == EmptyAction.TrueOnSearchEmpty)
            {
                int count = 0;
                foreach (var item in searchCol)
                {
                    count++;
                }

                if (count == 0)
                    return EmptyCheckResult.ReturnTrue;
            }

            return base.AdditionalEmptyChecks(specValue, searchValue);
        }
        protected override CheckMatchResult OnCheckMatch(object specValue, object searchValue)
        {

                // A null spec value acts as an empty collection, so the result is false, while a
                // non-collection value throws InvalidCastException.
                IEnumerable specCol = (IEnumerable)specValue ?? new object[0];

                foreach (var item in specCol)
                {
                    // Each spec item's Equals decides, so the types must match exactly: a boxed
                    // int 7 does not equal a boxed long 7.
                    if (item.Equals(searchValue))
                    {
                        return new CheckMatchResult { Result = true };
                    }
                }
                return new CheckMatchResult { Result = false };
        }
    }
}
