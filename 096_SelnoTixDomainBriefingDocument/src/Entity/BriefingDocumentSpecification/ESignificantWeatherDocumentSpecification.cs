/*
 * A specification carrying no fields of its own, so only its runtime type distinguishes it.
 */
namespace SelnoTix.Domain.BriefingDocument.Entity.BriefingDocumentSpecification
{
    public class ESignificantWeatherDocumentSpecification : EBriefingDocumentSpecification
    {
        public ESignificantWeatherDocumentSpecification() : base()
        {
        }
    }
}
