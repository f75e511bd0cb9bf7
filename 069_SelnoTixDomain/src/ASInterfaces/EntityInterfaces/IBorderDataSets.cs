using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Parent to border data sets.
    /// Is the one stop shop for border data.
    ///  * provides access to the current BorderDataSet
    /// </summary>
    public interface IBorderDataSets
    {
        /// <summary>
        /// Gets all border data sets currently on disk
        /// </summary>
        /// <returns>IEnumerable of BorderDataSet</returns>
        IEnumerable<IBorderDataSet> GetAllBorderDataSets();

        /// <summary>
        /// Gets the most recent valid BorderDataSet from the date specified
        /// </summary>
        /// <param name="time">The date to compare with</param>
        /// <param name="failIfNoneExists">Default true.</param> 
        /// <returns>BorderDataSet object</returns>
        IBorderDataSet GetMostRecentValidBorderDataSet(DateTime time, bool failIfNoneExists = true);

        /// <summary>
        /// Gets all valid border data sets from the given date
        /// </summary>
        /// <param name="time">The date to compare with</param>
        /// <returns>IEnumerable of BorderDataSet</returns>
        IEnumerable<IBorderDataSet> GetAllValidBorderDataSets(DateTime time);

        /// <summary>
        /// Adds a new border data set to the list of available data sets.
        /// </summary>
        /// <param name="newSet">Border data set</param>
        void Add(IBorderDataSet newSet);
    }
}
