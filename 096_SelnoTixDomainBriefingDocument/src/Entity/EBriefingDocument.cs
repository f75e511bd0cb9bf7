/*
 * Defines the one document format and the abstract base for produced documents. Each document
 * carries an untyped payload, a format and a metadata list.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.BriefingDocument.Entity
{
    /// <summary>
    /// PDF is the only member and also the first, so a Format that is never assigned reads as PDF.
    /// </summary>
    public enum DocumentFormat { PDF }

    public abstract class EBriefingDocument :  IEBriefingDocument
    {

        public List<IEBriefingDocumentMetaData> MetaDataCollection { get; set; }
        public Object Data { get; set; }

        public DocumentFormat Format { get; set; }

        protected EBriefingDocument()
        {
        }
    }
}
