/*
 * A specification type with no members; only its runtime type marks the request.
 */
namespace SelnoTix.Domain.BriefingDocument.Entity.BriefingDocumentSpecification
{
    public class ENOTAMSDocumentSpecification : EBriefingDocumentSpecification
    {

        public ENOTAMSDocumentSpecification() : base()
        {

        }
    }
}
