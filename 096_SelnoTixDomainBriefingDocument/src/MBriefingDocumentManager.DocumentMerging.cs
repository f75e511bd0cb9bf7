using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.BriefingDocument.Entity;
using System.Collections.Generic;
using UglyToad.PdfPig.Writer;

namespace SelnoTix.Domain.BriefingDocument
{
    public partial class MBriefingDocumentManager
    {
        /// <summary>
        /// Adds one adapter's package to the running result: where either is null the other stands;
        /// else one PDF with the pages of both, in order, and the metadata of both.
        /// </summary>
        private IEBriefingDocument mergeDocuments(IEBriefingDocument merged, IEBriefingDocument next)
        {
            if (merged == null)
                return next;
            if (next == null)
                return merged;

            var metaData = new List<IEBriefingDocumentMetaData>();
            metaData.AddRange(merged.MetaDataCollection ?? new List<IEBriefingDocumentMetaData>());
            metaData.AddRange(next.MetaDataCollection ?? new List<IEBriefingDocumentMetaData>());
            return new EMergedBriefingDocument
            {
                Data = PdfMerger.Merge(new List<byte[]> { (byte[])merged.Data, (byte[])next.Data }),
                MetaDataCollection = metaData,
                Format = DocumentFormat.PDF
            };
        }
    }
}
