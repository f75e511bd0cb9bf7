/*
 * Declares storage for source files: save one, load one by key, and page through them, optionally
 * filtered by type.
 */
using System;
using System.Threading.Tasks;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public interface ISourceFileRepository
    {
        Task SaveSourceFile(SourceFile sourceFile);

        Task<SourceFile> GetSourceFile(Guid key);

        Task<ItemsPage<SourceFile>> GetSourceFilesInformation(int page, int pageSize, string type = null);
    }
}
