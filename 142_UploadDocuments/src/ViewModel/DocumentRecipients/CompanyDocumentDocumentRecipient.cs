/*
 * Company-document recipient kind; data and mission id follow the base class defaults.
 */
namespace UploadDocuments.ViewModel.DocumentRecipients
{
    public class CompanyDocumentDocumentRecipient : DocumentRecipient
    {
        public override RecipientTypes RecipientType => RecipientTypes.CompanyDocument;
    }
}
