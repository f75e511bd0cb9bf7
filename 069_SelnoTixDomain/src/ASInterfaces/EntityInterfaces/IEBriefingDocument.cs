using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Interface describing a briefing document
    /// </summary>
    public interface IEBriefingDocument
    {
        /// <summary>
        /// Metadata describng the data passed to printer port
        /// </summary>
        List<IEBriefingDocumentMetaData> MetaDataCollection { get; set; }

        /// <summary>
        /// The document data
        /// </summary>
        Object Data { get; set; }
    }
}
