/*
 * A request listing the document specifications to produce and whether the results are merged. The
 * collection stays null until it is assigned.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.BriefingDocument.Entity
{
    public class EBriefingDocumentRequest : IEBriefingDocumentRequest
    {

        public ICollection<IEBriefingDocumentSpecification> DocumentSpecifications { get; set; }

        public Boolean MergeDocuments { get; set; }

        public EBriefingDocumentRequest()
        {
        }

    }
}
