/*
 * Converts in both directions between the XML authority set and a read-only list of core Authority
 * objects.
 */
using System.Collections.Generic;
using SelnoTix.OverflightCost.Core;
using SelnoTix.OverflightCost.XmlSchema.AuthoritySchema;
using Authority = SelnoTix.OverflightCost.Core.Authority;

namespace SelnoTix.OverflightCost.XmlSource
{
    public interface IXmlAuthorityConverter
    {
        IReadOnlyList<Authority> FromAuthoritySet(AuthoritySet authoritySet);
        AuthoritySet ToAuthoritySet(IReadOnlyList<Authority> authorities);
    }
}
