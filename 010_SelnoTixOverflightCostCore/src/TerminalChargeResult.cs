/*
 * Immutable terminal charge result that reads its success from the single result item on each
 * access rather than storing it.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    class TerminalChargeResult : ITerminalChargeResult
    {
        public TerminalChargeResult(Guid executionId, ITerminalChargeResultItem item,
            IReadOnlyDictionary<string, Guid> dataSourceReferences)
        {
            ExecutionId = executionId;
            ResultItem = item;
            DataSourceReferences = dataSourceReferences;
        }

        public Guid ExecutionId { get; }

        /// <summary>
        /// Not cached, so it always reflects the item's own flag.
        /// </summary>
        public bool Success => ResultItem.Success;

        public IReadOnlyDictionary<string, Guid> DataSourceReferences { get; }

        public ITerminalChargeResultItem ResultItem { get; }
    }
}
