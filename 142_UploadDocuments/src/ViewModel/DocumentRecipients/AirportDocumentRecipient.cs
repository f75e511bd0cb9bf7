/*
 * Airport recipient: GetData turns every '*' into '%', so "K*" comes back as "K%".
 */
namespace UploadDocuments.ViewModel.DocumentRecipients
{
    public class AirportDocumentRecipient : DocumentRecipient
    {
        public override string GetData()
        {
            return Data.Replace("*", "%");
        }

        public override RecipientTypes RecipientType => RecipientTypes.Airport;
    }
}
