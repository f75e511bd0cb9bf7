/*
 * Passes when the specification and search collections share at least one item under default
 * equality; e.g. spec [1, 2] and search [5, 2] pass on 2.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public class SequenceContainsCommonObjectRule<SpecificationType, SearchType> : PropertyRule<SpecificationType, SearchType>
    {
        public SequenceContainsCommonObjectRule(Expression<Func<SpecificationType, object>> specProp, Expression<Func<SearchType, object>> searchProp,
            EmptyAction emptyAction  = EmptyAction.FalseOnEitherEmpty, string description = "") : base(specProp, searchProp, emptyAction, description)
        {
        }

        protected override CheckMatchResult OnCheckMatch(object specValue, object searchValue)
        {
            
            IEnumerable specCol = (IEnumerable)specValue;
            IEnumerable searchCol = (IEnumerable)searchValue;
            // A null can still arrive after the empty handling, e.g. TrueOnBothEmpty with only one
            // side null, and it fails here.
            if (specCol == null || searchCol == null)
            {
                return new CheckMatchResult { Result = false };
            }
            // The spec items go into a hash set, so each search item is tested once without
            // rescanning. Duplicates collapse, and a null item present in both collections counts
            // as shared.
            ISet<object> specSet = new HashSet<object>();
            foreach (var item in specCol)
            {
                specSet.Add(item);
            }

            foreach (var item in searchCol)
            {
                if (specSet.Contains(item))
                {
                    return new CheckMatchResult { Result = true };
                }
            }
            return new CheckMatchResult { Result = false };

        }
    }
}
