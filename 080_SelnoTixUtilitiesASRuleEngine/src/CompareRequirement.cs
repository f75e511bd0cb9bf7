/*
 * The relation the specification value must bear to the search value.
 */
namespace SelnoTix.Utilities.ASRuleEngine
{
    public enum CompareRequirement
    {
        SmallerTham, BiggerThan, SmallerThanOrEqual, BiggerThanOrEqual
    }
}
