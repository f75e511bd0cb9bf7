using System;
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Common shape of overflight and terminal charge results.
    /// </summary>
    public interface IResult
    {
        Guid ExecutionId { get; }

        bool Success { get; }

        IReadOnlyDictionary<string, Guid> DataSourceReferences { get; }
    }

    /// <summary>
    /// Empty strings stand in for a missing currency or formula.
    /// </summary>
    public interface IResultItem
    {
        Guid ContextId { get; }

        bool Success { get; }

        int Cost { get; }

        string Currency { get; }

        IReadOnlyList<LogEntry> LogEntries { get; }

        /// <summary>
        /// The authority calculation entry used to calculate the cost.
        /// shall be set to the corresonding instance, if calculation has
        /// been successful.
        /// </summary>
        AuthorityCalculation CalculationEntry { get; }

        string CalculationFormula { get; }
    }
}
