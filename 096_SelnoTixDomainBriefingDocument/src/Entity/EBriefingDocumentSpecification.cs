/*
 * An abstract base with no members for the specification types here. Subclasses differ only by
 * their type and any flags they add.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.BriefingDocument.Entity
{
    public abstract class EBriefingDocumentSpecification : IEBriefingDocumentSpecification
    {

        protected EBriefingDocumentSpecification()
        {
        }

    }
}
