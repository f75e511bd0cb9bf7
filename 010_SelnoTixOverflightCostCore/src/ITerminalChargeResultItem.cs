namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Result of a terminal charge run: the airport authority, with no FIR.
    /// </summary>
    public interface ITerminalChargeResultItem : IResultItem
    {
        string Authority { get; }
    }
}
