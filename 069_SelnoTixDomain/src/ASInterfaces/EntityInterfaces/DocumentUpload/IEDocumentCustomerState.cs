/*
 * Holds settable integer counts of uploads and uploaded megabytes, plus MaxMB.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload
{
    public interface IEDocumentCustomerState
    {
        int UploadedCount { get; set; }
        int UploadedMB { get; set; }
        int MaxMB { get; set; }
    }
}
