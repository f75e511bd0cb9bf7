/*
 * Serves FIR entries read once from the FIR mapping, indexed by FIR code and by authority code.
 * Both lookups are built in the constructor and never change.
 */
using System.Collections.Generic;
using System.Linq;
using SelnoTix.OverflightCost.Core;
using SelnoTix.OverflightCost.XmlSchema.FirSchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public class XmlFIRRepository : IFIRRepository
    {
        private readonly IReadOnlyDictionary<string, FirEntry> firLookup;
        private readonly IReadOnlyDictionary<string, IReadOnlyList<FirEntry>> authorityLookup;

        private static readonly IReadOnlyList<FirEntry> EmptyList =
            new List<FirEntry>(0);

        public XmlFIRRepository(IFIRMappingXmlSourceProvider sourceProvider)
        {
            // build entire list
            var firList = sourceProvider.GetFIRMapping()
                .Entries
                .Select(x => new
                {
                    FIR = new FirEntry(x.Code, x.IsOceanic, x.Authority, x.AuthorityName),
                    Authority = x.Authority
                })
                .GroupBy(x => x.FIR.Code) // just in case any duplicates exist
                .Select(x => x.First())
                .ToList();

            // The grouping above keeps only the first entry per code, so this ToDictionary cannot
            // hit a duplicate key.
            firLookup = firList.ToDictionary(x => x.FIR.Code, x => x.FIR);
            // Each authority maps to its FIRs in the order they appear in the deduplicated list.
            authorityLookup = firList.GroupBy(x => x.Authority)
                .ToDictionary(x => x.Key, x => x.Select(y => y.FIR).ToList() as IReadOnlyList<FirEntry>);
        }

        public FirEntry GetFIR(string code)
        {
            // Unknown codes return null rather than throwing.
            return firLookup.ContainsKey(code) ? 
                firLookup[code] : 
                null;
        }

        public IReadOnlyList<FirEntry> GetFIRByAuthority(string authorityCode)
        {
            // Unknown authorities get the shared empty list, never null.
            return authorityLookup.ContainsKey(authorityCode) ?
                authorityLookup[authorityCode] :
                EmptyList;
        }
    }
}
