namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Parent to border data sets.
    /// Is the one stop shop for border data.
    ///  * provides access to the current BorderDataSet
    /// </summary>
    public interface IBorderIntersectionDataSets
    {
        /// <summary>
        /// The single intersection data set exposed by this parent.
        /// </summary>
        IBorderIntersectionDataSet DataSet { get; set; }
    }
}
