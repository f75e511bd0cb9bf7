/*
 * A concrete document type for merged output that adds nothing to its base.
 */
namespace SelnoTix.Domain.BriefingDocument.Entity
{
    public class EMergedBriefingDocument : EBriefingDocument
    {
        public EMergedBriefingDocument() : base()
        {
        }
    }
}
