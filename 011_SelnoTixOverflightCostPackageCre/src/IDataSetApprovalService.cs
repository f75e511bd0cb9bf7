/*
 * Declares the operation that marks a stored data set, chosen by ID, as approved.
 */
using System;
using System.Threading.Tasks;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public interface IDataSetApprovalService
    {
        Task ApproveDataSet(Guid id);
    }
}
