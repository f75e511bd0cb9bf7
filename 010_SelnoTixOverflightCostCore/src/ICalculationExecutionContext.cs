using System;

namespace SelnoTix.OverflightCost.Core
{
    public interface ICalculationExecutionContext : IReadOnlyCalculationContext, ICalculationLogger
    {
        /// <summary>
        /// Read the value of the a parameter by its name. If the parameter
        /// containing the value is not found, then this method shall return <c>null</c>.
        /// </summary>
        /// <param name="parameterName"></param>
        /// <returns></returns>
        object GetParameterValue(string parameterName);

        /// <summary>
        /// Builds the overflight result item from the current context state.
        /// </summary>
        IOverflightCostResultItem CreateResult();

        ITerminalChargeResultItem CreateTerminalChargeResult();

        /// <summary>
        /// Records the selected calculation and its cost on the context.
        /// </summary>
        void ApplyRuleSelection(IRuleSelectionResult result);

        ICalculationLogger Logger { get; }


        /// <summary>
        /// Marks the calculation as failed with the exception.
        /// </summary>
        void Fail(Exception ex);
    }
}
