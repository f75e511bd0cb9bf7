namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Country selects overflight rules; Airport selects terminal charge rules.
    /// </summary>
    public enum AuthorityCategory
    {
        /// <summary>
        /// Overflight
        /// </summary>
        Country = 0,

        /// <summary>
        /// Terminal Charge
        /// </summary>
        Airport
    }
}
