/*
 * Terminal charge result carrying a single result item alongside the shared result data.
 */
namespace SelnoTix.OverflightCost.Core
{
    public interface ITerminalChargeResult : IResult
    {
        ITerminalChargeResultItem ResultItem { get; }
    }
}
