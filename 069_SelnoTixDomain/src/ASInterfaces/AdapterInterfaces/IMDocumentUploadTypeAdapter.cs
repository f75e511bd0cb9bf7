/*
 * Reads document upload types, either all of them or the single one that matches a string
 * identifier.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IMDocumentUploadTypeAdapter
    {
        IEnumerable<IEDocumentUploadType> GetAllData();

        IEDocumentUploadType GetData(string identifier);
    }
}
