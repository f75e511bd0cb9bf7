namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Per-segment result that adds the FIR and the authority.
    /// </summary>
    public interface IOverflightCostResultItem : IResultItem
    {
        /// <summary>
        /// The FIR code of the selected authority rule.
        /// </summary>
        string FIR { get; }

        /// <summary>
        /// The authority code of the executed authority rule.
        /// </summary>
        string Authority { get; }
    }
}
