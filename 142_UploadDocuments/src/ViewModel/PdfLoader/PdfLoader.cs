/*
 * Opens a path as a DynamicPDF merger document only when it names an existing file, otherwise
 * null; ValidatePdf relies on the constructor throwing for a bad PDF.
 */
using ceTe.DynamicPDF.Merger;
using UploadDocuments.ViewModel.Validator;

namespace UploadDocuments.ViewModel.PdfLoader
{
    public class PdfLoader
    {
        public PdfDocument LoadPdfDocument(string selectedDocumentPath)
        {
            if (UploadValidator.IsUserDocument(selectedDocumentPath))
            {
                return new PdfDocument(selectedDocumentPath);
            }

            return null;
        }
    }
}
