using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Used as a data source to find information about any reoccurring Flight Information Region (FIR)
    /// entries provided by the database.
    /// </summary>
    public interface IFIRRepository
    {
        /// <summary>
        /// Load a <see cref="FirEntry"/> via its FIR code.
        /// </summary>
        /// <param name="code"></param>
        /// <returns></returns>
        FirEntry GetFIR(string code);

        /// <summary>
        /// Return a read-only list of all FIR entries by their authority.
        /// </summary>
        /// <param name="authorityCode"></param>
        /// <returns></returns>
        IReadOnlyList<FirEntry> GetFIRByAuthority(string authorityCode);
    }
}
