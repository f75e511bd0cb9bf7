/*
 * Recipient kind for aircraft types; data and mission id use base defaults.
 */
namespace UploadDocuments.ViewModel.DocumentRecipients
{
    public class AircraftTypeDocumentRecipient : DocumentRecipient
    {
        public override RecipientTypes RecipientType => RecipientTypes.AircraftType;
    }
}
