/*
 * Passes when the collection taken from the search object holds an item equal to the value taken
 * from the specification; e.g. spec 3 and search [1, 3] pass.
 */
using System;
using System.Collections;
using System.Linq.Expressions;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public class SearchSequenceContainsRule<SpecificationType, SearchType> : PropertyRule<SpecificationType, SearchType>
    {
        public SearchSequenceContainsRule(Expression<Func<SpecificationType, object>> specProp, Expression<Func<SearchType, object>> searchProp,
            EmptyAction emptyAction = EmptyAction.FalseOnEitherEmpty, string description = "") : 
                base(specProp, searchProp, emptyAction, description){

        }

        /// <summary>
        /// With TrueOnSearchEmpty, a non-null search collection that yields no items makes the rule
        /// pass. Every other setting defers to the base, which returns Continue.
        /// </summary>
        protected override EmptyCheckResult AdditionalEmptyChecks(object specValue, object searchValue)
        {
            IEnumerable searchCol = searchValue as IEnumerable;
            if(searchCol!=null && this.emptyAction == EmptyAction.TrueOnSearchEmpty)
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

            // A non-null search value that is not IEnumerable throws InvalidCastException on this
            // cast.
            IEnumerable searchCol = (IEnumerable)searchValue;
            if(searchCol == null)
            {
                return new CheckMatchResult { Result = false };
            }
            
            foreach (var item in searchCol)
            {         
                // Null items are skipped and each item's own Equals decides, so boxed types must
                // agree: int 3 does not equal long 3.
                if(item!=null && item.Equals(specValue))
                {
                    return new CheckMatchResult { Result = true };
                }
            }
            return new CheckMatchResult { Result = false };
        }
    }
}
