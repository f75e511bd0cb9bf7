/*
 * Overflight calculation result whose per-segment items can be read by array, count, index or
 * enumeration.
 */
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    public interface IOverflightCostResult : IResult, IEnumerable<IOverflightCostResultItem>
    {
        IOverflightCostResultItem[] Items { get; }

        int Count { get; }

        IOverflightCostResultItem this[int idx] { get; }
    }
}
