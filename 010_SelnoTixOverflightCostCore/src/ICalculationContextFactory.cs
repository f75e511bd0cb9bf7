using System;

namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Used to create a new instance of <see cref="ICalculationContext"/> for a single calculation execution.
    /// 
    /// This exists in so that the engine implementation can use a custom calculation context
    /// implementation for the execution of the rule selection and evaluation.
    /// </summary>
    public interface ICalculationContextFactory
    {
        /// <summary>
        /// executionId defaults to Guid.Empty when it is not supplied.
        /// </summary>
        ICalculationExecutionContext CreateOverflightCostContext(OverflightCostSegmentParameters segment, ICalculationLogger logger, Guid executionId = default);

        /// <summary>
        /// Creates a context for terminal charges, as opposed to overflight segments.
        /// </summary>
        ICalculationExecutionContext CreateTerminalChargeContext(TerminalChargeParameters parameter, ICalculationLogger logger, Guid executionId = default);
    }
}
