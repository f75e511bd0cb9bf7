/*
 * Terminal charge counterpart of the overflight result item, without a FIR. The constructor copies
 * the context's id, success, cost, log entries, authority name and applied calculation. Currency
 * and formula are derived from that calculation on each access.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    class TerminalChargeResultItem : ITerminalChargeResultItem
    {
        public TerminalChargeResultItem(TerminalChargeCalculationContext ctx)
        {
            ContextId = ctx.ContextId;
            Success = ctx.Success;
            Cost = ctx.Cost;
            LogEntries = ctx.LogEntries;
            // A missing authority gives an empty name, not null.
            Authority = ctx.Authority?.Name ?? string.Empty;
            CalculationEntry = ctx.AppliedCalculation;
        }

        public Guid ContextId { get; private set; }

        public string Authority { get; private set; }

        public bool Success { get; private set; }

        public int Cost { get; private set; }

        /// <summary>
        /// Empty when no calculation was applied.
        /// </summary>
        public string Currency => CalculationEntry?.Currency ?? string.Empty;

        public IReadOnlyList<LogEntry> LogEntries { get; private set; }

        public string CalculationFormula => CalculationEntry?.Formula.FormulaText ?? string.Empty;

        public AuthorityCalculation CalculationEntry { get; private set; }
    }
}
