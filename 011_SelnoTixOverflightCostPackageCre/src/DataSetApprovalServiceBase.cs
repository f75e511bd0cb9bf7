/*
 * Approves a stored data set by its ID through the injected repository. It loads the set without
 * its XML payload, throws if none is found, and writes the Approved state only when the set is not
 * already approved.
 */
using System;
using System.Threading.Tasks;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public abstract class DataSetApprovalServiceBase: IDataSetApprovalService
    {
        private readonly IXmlDataSetRepository xmlDataSetRepository;

        public DataSetApprovalServiceBase(IXmlDataSetRepository xmlDataSetRepository)
        {
            this.xmlDataSetRepository = xmlDataSetRepository ?? throw new ArgumentNullException(nameof(xmlDataSetRepository));
        }

        public virtual async Task ApproveDataSet(Guid id)
        {
            var xmlDataSet = await xmlDataSetRepository.GetDataSet(id, false);
            if (xmlDataSet == null)
                throw new ApplicationException($"DataSet not found. ID: {id}");

            // Returning early here means a second approval of the same set does not write to
            // storage again.
            if(xmlDataSet.ApprovalState== DataSetApprovalStates.Approved)
                return;

            await xmlDataSetRepository.SetDataSetApprovalState(id, DataSetApprovalStates.Approved);
        }
    }
}
