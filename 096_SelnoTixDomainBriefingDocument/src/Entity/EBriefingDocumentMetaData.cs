/*
 * Holds the descriptive fields for one briefing document: an identifier, a title, the flight level
 * as text and a validity window. Dates that are never set read as DateTime.MinValue.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;

namespace SelnoTix.Domain.BriefingDocument.Entity
{
    public class EBriefingDocumentMetaData : IEBriefingDocumentMetaData
    {
        public string DocumentID { get; set; }
        public string DocumentTitle { get; set; }
        public string FlightLevel { get; set; }
        public DateTime ValidFrom { get; set; }
        public DateTime ValidTo { get; set; }

        public EBriefingDocumentMetaData()
        {
        }

    }
}
