namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Service, which is used to perform the actual calculation process during the
    /// <see cref="IOverflightCostCalculator"/>'s <see cref="IOverflightCostCalculator.Calculate(OverflightCostSegmentParameters, ICalculationLogger)"/> method.
    /// </summary>
    public interface ICalculationEngine
    {
        /// <summary>
        /// Selects the applicable authority calculation for the context. Its result is passed to
        /// ApplyRuleSelection.
        /// </summary>
        IRuleSelectionResult Execute(ICalculationExecutionContext context);
    }
}
