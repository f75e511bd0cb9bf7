/*
 * Turns one overflight calculation context into a result item. The constructor copies the
 * context's id, FIR, success flag, cost, log entries, authority name and applied calculation once.
 * Currency and formula are derived from that calculation on each access and fall back to an empty
 * string when none was applied.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    class OverflightCostResultItem : IOverflightCostResultItem
    {
        public OverflightCostResultItem(OverflightCostCalculationContext ctx)
        {
            ContextId = ctx.ContextId;
            FIR = ctx.FIR;
            Success = ctx.Success;
            Cost = ctx.Cost;
            LogEntries = ctx.LogEntries;
            // An unresolved authority yields an empty name rather than null.
            Authority = ctx.Authority?.Name ?? string.Empty;
            CalculationEntry = ctx.AppliedCalculation;
        }

        public Guid ContextId { get; private set; }

        public string FIR { get; private set; }

        public string Authority { get; private set; }

        public bool Success { get; private set; }

        public int Cost { get; private set; }

        public string Currency => CalculationEntry?.Currency ?? string.Empty;

        public IReadOnlyList<LogEntry> LogEntries { get; private set; }

        public string CalculationFormula => CalculationEntry?.Formula.FormulaText ?? string.Empty;

        public AuthorityCalculation CalculationEntry { get; private set; }
    }
}
