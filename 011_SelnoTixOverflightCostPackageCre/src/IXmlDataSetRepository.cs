/*
 * Declares storage for XML data sets: fetch one by key or the newest approved set of a type,
 * optionally without payload, save, and set the approval state.
 */
using System;
using System.Threading.Tasks;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public interface IXmlDataSetRepository
    {
        Task<XmlDataSet> GetDataSet(Guid key, bool includeData = true);

        Task<XmlDataSet> GetLatestApprovedDataSet(string type, bool includeData = false);

        Task SaveDataSet(XmlDataSet dataSet);

        Task SetDataSetApprovalState(Guid id, DataSetApprovalStates state);
    }
}
