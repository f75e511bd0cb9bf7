/*
 * Collects navigation data sets, lists all of them or those valid at a time, returns the most
 * recent valid one and accepts new sets.
 */
using System.Collections;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface INAVDataSets
    {
        IEnumerable<INAVDataSet> GetAllNAVDataSets();
        INAVDataSet GetMostRecentValidNAVDataSet(System.DateTime time, bool failIfNoneExists = true);
        IEnumerable<INAVDataSet> GetAllValidNavDataSets(System.DateTime time);
        bool ContainsCurrentlyValidData();

        void Add(INAVDataSet newSet);
    }
}
