/*
 * A specification with no members; its type alone tells it apart from the sibling specifications.
 */
namespace SelnoTix.Domain.BriefingDocument.Entity.BriefingDocumentSpecification
{
    public class EWXDocumentSpecification : EBriefingDocumentSpecification
    {

        public EWXDocumentSpecification() : base()
        {
        }
    }
}
