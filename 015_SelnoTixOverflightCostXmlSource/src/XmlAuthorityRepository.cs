/*
 * Builds in-memory lookups of core authorities once, at construction, and answers every query from
 * them. Authorities come from the authority source through a converter. FIR and airport mapping
 * entries are then joined to them by authority code, indexing authorities by FIR code and by
 * airport ICAO code.
 */
using SelnoTix.OverflightCost.Core;
using SelnoTix.OverflightCost.XmlSchema.AirportSchema;
using SelnoTix.OverflightCost.XmlSchema.FirSchema;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.OverflightCost.XmlSource
{
    public class XmlAuthorityRepository : IAuthorityRepository
    {
        private readonly IReadOnlyDictionary<string, Authority> codeLookup;
        private readonly IReadOnlyDictionary<string, Authority> firLookup;
        private readonly IReadOnlyDictionary<string, Authority> airportLookup;

        public XmlAuthorityRepository(IAuthorityXmlSourceProvider authoritySourceProvider,
                                      IFIRMappingXmlSourceProvider firSourceProvider,
                                      IAirportMappingXmlSourceProvider airportSourceProvider,
                                      IXmlAuthorityConverter converter = null)
        {
            var authorityReadModel = authoritySourceProvider.GetAuthoritySet();
            var authorities = (converter ?? new DefaultXmlAuthorityConverter()).FromAuthoritySet(authorityReadModel);

            // ToDictionary throws on a duplicate authority code, so construction fails if the set
            // contains one.
            codeLookup = authorities.ToDictionary(x => x.Code);

            var firEntries = firSourceProvider.GetFIRMapping().Entries ?? Enumerable.Empty<FIREntry>();
            // Grouping keeps only the first entry per FIR code, which prevents a duplicate-key
            // error in ToDictionary. The join drops entries whose authority code matches no
            // authority.
            var firLookups = firEntries.GroupBy(x => x.Code).Select(x => x.First()).Join(authorities, x => x.Authority, x => x.Code, (s, a) => new { FIR = s.Code, Authority = a });
            firLookup = firLookups.ToDictionary(x => x.FIR, x => x.Authority);

            var airportEntries = airportSourceProvider.GetAirportMapping().Entries ?? Enumerable.Empty<AirportEntry>();
            // The entry's IataCode value is what is matched against the authority code. The result
            // is keyed by IcaoCode, keeping the first entry per ICAO code.
            var airportLookups = airportEntries.GroupBy(x => x.IcaoCode).Select(x => x.First()).Join(authorities, x => x.IataCode, x => x.Code, (s, a) => new { AirportIcao = s.IcaoCode, Authority = a });
            airportLookup = airportLookups.ToDictionary(key => key.AirportIcao, val => val.Authority);
        }

        /// <summary>
        /// The authority is returned only when its category matches as well. A code stored with
        /// category Country gives null when asked for any other category, and an unknown code also
        /// gives null.
        /// </summary>
        public Authority GetByCode(AuthorityCategory category, string authorityCode)
        {
            codeLookup.TryGetValue(authorityCode, out var authority);

            if (authority?.Category == category)
            {
                return authority;
            }

            return null;
        }

        public Authority GetCountryByFIR(string fir)
        {
            firLookup.TryGetValue(fir, out var authority);
            return authority;
        }

        public Authority GetAirportByIcao(string icao)
        {
            airportLookup.TryGetValue(icao, out var authority);
            return authority;
        }
    }
}
