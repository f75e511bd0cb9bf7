/*
 * Lists the approval states a data set can have; zero is Unknown.
 */
namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public enum DataSetApprovalStates
    {
        Unknown = 0,
        Draft,
        Approved,
        Rejected
    }
}
