/*
 * Carries the percentage for an upload progress event; the value is fixed at construction.
 */
namespace UploadDocuments.ViewModel.DocumentUploader
{
    public class DocumentUploadProgressChangedEventArgs
    {
        public DocumentUploadProgressChangedEventArgs(double progressPercentage)
        {
            ProgressPercentage = progressPercentage;
        }

        public double ProgressPercentage { get; }
    }
}
