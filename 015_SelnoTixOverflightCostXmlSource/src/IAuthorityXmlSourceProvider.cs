/*
 * Contract for any source that supplies the authority set.
 */
using SelnoTix.OverflightCost.XmlSchema.AuthoritySchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public interface IAuthorityXmlSourceProvider
    {
        AuthoritySet GetAuthoritySet();
    }
}
