using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Interface defining a border data set.
    /// Contains meta data about a complete set of border data:
    ///  * MountPoints, Intersections
    /// </summary>
    public interface IBorderIntersectionDataSet
    {
        /// <summary>
        /// The name of the data set
        /// </summary>
        string Name { get; }

        /// <summary>
        /// The date the data set is valid from
        /// </summary>
        DateTime ValidFrom { get; }

        /// <summary>
        /// The date the data set is valid to
        /// </summary>
        DateTime ValidTo { get; }

        /// <summary>
        /// The create date for the data set
        /// </summary>
        DateTime CreateDate { get; }

        /// <summary>
        /// The connection string to the data set
        /// </summary>
        string ConnectionString { get; }

        /// <summary>
        /// The data directory of borders
        /// </summary>
        string Directory { get; set; }
    }
}
