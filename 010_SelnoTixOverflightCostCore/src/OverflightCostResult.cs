/*
 * Immutable result of one overflight calculation run: the execution id, the overall success flag
 * computed by the caller, the data source references used and the per-segment items. The item
 * array backs the count, the indexer and the enumerator, so an index outside the array throws
 * IndexOutOfRangeException.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.OverflightCost.Core
{
    internal class OverflightCostResult : IOverflightCostResult
    {
        public OverflightCostResult(Guid executionId, bool success, IOverflightCostResultItem[] items, IReadOnlyDictionary<string, Guid> dataSourceReferences)
        {
            ExecutionId = executionId;
            Success = success;
            Items = items;
            DataSourceReferences = dataSourceReferences;
        }

        public Guid ExecutionId { get; }

        public bool Success { get; }

        public IReadOnlyDictionary<string, Guid> DataSourceReferences { get; }

        public IOverflightCostResultItem[] Items { get; }

        public int Count => Items.Length;

        public IOverflightCostResultItem this[int idx] => Items[idx];

        public IEnumerator<IOverflightCostResultItem> GetEnumerator()
        {
            return Items.AsEnumerable().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return Items.GetEnumerator();
        }
    }
}
