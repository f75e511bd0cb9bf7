/*
 * Recipient kind for one aircraft tail number; data and mission id use the base defaults.
 */
namespace UploadDocuments.ViewModel.DocumentRecipients
{
    public class SpecificAircraftTailNumberDocumentRecipient : DocumentRecipient
    {
        public override RecipientTypes RecipientType => RecipientTypes.SpecificAircraftTailNumber;
    }
}
