namespace SelnoTix.Utility.AtcRouteResolver
{
    /// <summary>
    /// Result of a profile transition check.
    /// </summary>
    internal class ProfileTransitionInfo
    {
        /// <summary>
        /// Gets or sets a value indicating whether transitions are possible.
        /// </summary>
        public bool IsPossible { get; set; }

        /// <summary>
        /// Gets or sets the calculated achieved flight level.
        /// </summary>
        public int AchievedFL { get; set; }
    }
}
