/*
 * Declares a processor that turns a source file into a result for a data set.
 */
using System;
using System.Threading.Tasks;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public interface ISourceFileProcessor<T>
    {
        Task<T> Process(Guid dataSetId, SourceFile sourceFile);
    }
}
