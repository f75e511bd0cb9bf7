/*
 * Passes when the two extracted values are equal by object.Equals, after PropertyRule's empty
 * handling has run.
 */
using System;
using System.Linq.Expressions;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public class PropertyEqualsRule<SpecificationType, SearchType> : PropertyRule<SpecificationType, SearchType>
    {
        /// <summary>
        /// Leaves both getters unset for a derived class to assign, as SimplePropertySelectionRule
        /// does.
        /// </summary>
        protected PropertyEqualsRule() { }

        public PropertyEqualsRule(Expression<Func<SpecificationType, object>> specProp, Expression<Func<SearchType, object>> searchProp,
            EmptyAction emptyAction = EmptyAction.FalseOnEitherEmpty, string description = "") : base(specProp, searchProp, emptyAction, description)
        {
        }

        protected override CheckMatchResult OnCheckMatch(object specRes, object searchRes)
        {
            // Values arrive boxed, so their runtime types must agree: a boxed int 5 and a boxed
            // long 5 are unequal.
            if (!object.Equals(specRes, searchRes))
            {
                return new CheckMatchResult { Result = false };
            }
            return new CheckMatchResult { Result = true };
        }
    }
}
