/*
 * A memberless specification type that inherits everything from its abstract base and adds no
 * fields or behaviour.
 */
namespace SelnoTix.Domain.BriefingDocument.Entity.BriefingDocumentSpecification
{
    public class EVerticalCrossSectionDocumentSpecification : EBriefingDocumentSpecification
    {
        public EVerticalCrossSectionDocumentSpecification() : base()
        {
        }
    }
}
