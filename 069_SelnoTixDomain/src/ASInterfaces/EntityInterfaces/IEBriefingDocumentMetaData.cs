/*
 * An empty class with no members, so instances carry no data.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public class IEBriefingDocumentMetaData
    {
    }
}
