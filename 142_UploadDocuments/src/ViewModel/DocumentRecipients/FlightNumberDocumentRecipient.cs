/*
 * Flight-number recipient kind; data and mission id use the base defaults.
 */
namespace UploadDocuments.ViewModel.DocumentRecipients
{
    public class FlightNumberDocumentRecipient : DocumentRecipient
    {
        public override RecipientTypes RecipientType => RecipientTypes.FlightNumber;
    }
}
