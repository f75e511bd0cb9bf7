/*
 * All-flights recipient that reports mission id 1 instead of its enum value.
 */
namespace UploadDocuments.ViewModel.DocumentRecipients
{
    public class AllFlightsDocumentRecipient : DocumentRecipient
    {
        public override RecipientTypes RecipientType => RecipientTypes.AllFlights;

        public override int GetMissionId()
        {
            return 1;
        }
    }
}
