using System;
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Read-only view on the state of a single calculation.
    /// </summary>
    public interface IReadOnlyCalculationContext : ICalculationLogger
    {
        string FIR { get; }

        /// <summary>
        /// Used for terminal charges; overflight contexts use FIR instead.
        /// </summary>
        string AirportICAO { get; }

        Authority Authority { get; }

        bool HasAuthority { get; }

        Guid ExecutionId { get; }

        Guid ContextId { get; }

        IReadOnlyDictionary<string, ValuedParameter> ValuedParameters { get; }

        AuthorityCalculation AppliedCalculation { get; }

        bool HasAppliedCalculation { get; }

        /// <summary>
        /// Integer cost, so any fractional part of the calculated value is not kept here.
        /// </summary>
        int Cost { get; }

        bool Success { get; }

        /// <summary>
        /// Validity of the input, which is separate from Success.
        /// </summary>
        bool IsValid { get; }

        Exception Exception { get; }

        IReadOnlyList<LogEntry> LogEntries { get; }

        /// <summary>
        /// Find a valued parameter by its definition code.
        /// </summary>
        /// <param name="definitionCode"></param>
        /// <param name="throwIfNotFound"></param>
        /// <returns></returns>
        ValuedParameter GetValuedParameterByDefintionCode(string definitionCode, bool throwIfNotFound = false);
    }
}
