/*
 * Compares one search property with a fixed value given at construction, ignoring the
 * specification object.
 */
using System;
using System.Linq.Expressions;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public class SimplePropertySelectionRule<SpecificationType, SearchType> : PropertyEqualsRule<SpecificationType, SearchType>
    {
        public SimplePropertySelectionRule(Expression<Func<SearchType, object>> searchProp, object value, EmptyAction emptyAction =  EmptyAction.FalseOnEitherEmpty)
        {
            searchProperty = searchProp.Compile();
            // The spec side always yields value, so a null or blank value counts as an empty
            // specification.
            specProperty = (sType) => value;
            this.emptyAction = emptyAction;
        }
    }
}
