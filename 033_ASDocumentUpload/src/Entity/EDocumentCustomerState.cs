/*
 * Reports a customer's upload totals as a data contract: the number of documents, the megabytes
 * used and the megabyte limit.
 */
using System.Runtime.Serialization;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;

namespace ASDocumentUpload.Entity
{
    [DataContract]
    public class EDocumentCustomerState : IEDocumentCustomerState
    {
        [DataMember]
        public int UploadedCount { get; set; }
        [DataMember]
        public int UploadedMB { get; set; }
        [DataMember]
        public int MaxMB { get; set; }
    }
}
