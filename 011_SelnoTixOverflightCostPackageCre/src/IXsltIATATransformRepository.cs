/*
 * Declares a source for the newest transform data, returned as a string.
 */
using System.Threading.Tasks;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public interface IXsltIATATransformRepository
    {
        Task<string> GetLastestTransformData();
    }
}
