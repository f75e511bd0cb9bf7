/*
 * Compares the specification value to the search value through IComparable and reports whether the
 * requirement holds, with the specification value on the left of the relation. The empty-value
 * handling in PropertyRule runs first. Whatever it lets through reaches OnCheckMatch, which
 * branches on the sign of CompareTo. Equal values pass only the OrEqual requirements.
 */
using System;
using System.Linq.Expressions;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public class PropertyCompareRule<SpecificationType, SearchType> : PropertyRule<SpecificationType, SearchType>
    {
        private CompareRequirement req;

        public PropertyCompareRule(Expression<Func<SpecificationType, object>> specProp, Expression<Func<SearchType, object>> searchProp, CompareRequirement req, EmptyAction emptyAction = EmptyAction.FalseOnEitherEmpty, string description = "") : base(specProp, searchProp, emptyAction, description)
        {
            this.req = req;
        }

        protected override CheckMatchResult OnCheckMatch(object specRes, object searchRes)
        {
            // A null that gets past the empty handling also lands on this throw, such as with
            // TrueOnBothEmpty when only one side is null.
            if (!(specRes is IComparable) || !(searchRes is IComparable))
            {
                throw new Exception("Values must implement IComparable to be used in PropertyComapreRule");
            }
            // CompareTo on a boxed value may throw for mixed types, e.g. a boxed int compared with
            // a boxed long.
            int comparison = ((IComparable)specRes).CompareTo(searchRes);
            if (comparison == 0)
            {
                switch (this.req)
                {
                    case CompareRequirement.SmallerThanOrEqual:
                    case CompareRequirement.BiggerThanOrEqual:
                        return new CheckMatchResult { Result = true };
                    default:
                        return new CheckMatchResult { Result = false }; 
                }
            }
             // Example: spec 10 and search 7 give a positive comparison, so BiggerThan and
             // BiggerThanOrEqual pass and the others fail.
             if (comparison > 0)
            {
                switch (this.req)
                {
                    case CompareRequirement.BiggerThan:
                    case CompareRequirement.BiggerThanOrEqual:
                        return new CheckMatchResult { Result = true };
                    default:
                        return new CheckMatchResult { Result = false };
                }
            }
             //specVal < searchVal
            switch (this.req)
            {
                // A negative comparison, e.g. spec 3 and search 8, passes only SmallerTham and
                // SmallerThanOrEqual.
                case CompareRequirement.SmallerTham:
                case CompareRequirement.SmallerThanOrEqual:
                    return new CheckMatchResult { Result = true };
                default:
                    return new CheckMatchResult { Result = false };
            }
        }
    }
}
