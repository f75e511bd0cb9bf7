namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    /// <summary>
    /// The possibilities for when two file-based items with the same name, have an unclear relation.
    /// </summary>
    public enum EValueClashStatus
    {
        /// <summary>
        /// In general no clash.
        /// </summary>
        NoClash = 0,
        /// <summary>
        /// In case where there is a clash, but there is no clear decision as to which version of a given item that wins in this case.
        /// </summary>
        ClashCanWrite,
        /// <summary>
        /// In case where there is a clash, and the decision on which version of a given item wins, is clearly not this item's version.
        /// </summary>
        ClashCannotWrite,
        /// <summary>
        /// The name the save dialog gives ClashCanWrite: the existing item may be overwritten.
        /// </summary>
        ClashOverWritingPossible = ClashCanWrite
    }
}
