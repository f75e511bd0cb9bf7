namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Enumeration defining the possible data types of a <see cref="Parameter"/> instance.
    /// </summary>
    public enum DataType
    {
        /// <summary>
        /// Undetermined state; please fill in correct data type
        /// </summary>
        Unknow = 0,

        /// <summary>
        /// The members after Unknow are numbered 1 to 3 in declaration order. Reordering them
        /// changes their numeric values.
        /// </summary>
        Double,

        String,

        Boolean
    }
}
