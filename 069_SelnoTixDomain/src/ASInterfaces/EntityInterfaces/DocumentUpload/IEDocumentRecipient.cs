/*
 * A named recipient with key value strings that yields an IEDocumentUploadItem key.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload
{
    public interface IEDocumentRecipient
    {
        string Name { get; }

        string[] KeyValues { get; }

        IEDocumentUploadItem GetDocumentKey();
    }
}
