/*
 * Supplies named GUID references to data sources, keyed by name.
 */
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    public interface IDataSourceReferenceProvider
    {
        IReadOnlyDictionary<string, System.Guid> GetDataSourceReferences();
    }
}
