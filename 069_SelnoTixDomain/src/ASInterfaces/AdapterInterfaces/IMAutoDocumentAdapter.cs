/*
 * Reads every auto document found under the given document path and returns them as a sequence.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using System.Collections.Generic;
using System.Xml.Schema;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IMAutoDocumentAdapter
    {
        IEnumerable<IEAutoDocument> GetAllData(string documentPath);
    }
}
