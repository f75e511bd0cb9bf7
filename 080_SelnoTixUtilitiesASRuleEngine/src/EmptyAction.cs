/*
 * Decides pass or fail when the specification value, the search value, or both are empty.
 */
namespace SelnoTix.Utilities.ASRuleEngine
{
    public enum EmptyAction
    {
        FalseOnBothEmpty,
        FalseOnSpecificationEmpty,
        FalseOnSearchEmpty,
        FalseOnEitherEmpty,
        TrueOnBothEmpty,
        TrueOnEitherEmpty,
        TrueOnSpecificationEmpty,
        TrueOnSearchEmpty,
    }
}
