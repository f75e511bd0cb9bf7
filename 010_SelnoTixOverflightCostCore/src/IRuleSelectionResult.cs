/*
 * Outcome of rule selection: the chosen calculation, if any, and its evaluation.
 */
namespace SelnoTix.OverflightCost.Core
{
    public interface IRuleSelectionResult
    {
        AuthorityCalculation Calculation { get; }

        bool HasCalculation { get; }

        double Execute();
    }
}
