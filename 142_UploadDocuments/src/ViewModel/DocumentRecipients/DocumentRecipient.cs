/*
 * Base for every recipient kind: holds one data string that starts empty and is shown unchanged by
 * ToString and GetData, while GetMissionId defaults to the numeric value of the subclass's
 * RecipientType.
 */
namespace UploadDocuments.ViewModel.DocumentRecipients
{
    public abstract class DocumentRecipient
    {
        public abstract RecipientTypes RecipientType { get; }

        protected string Data { get; set; }

        public DocumentRecipient()
        {
            Data = string.Empty;
        }

        public virtual string GetData()
        {
            return Data;
        }

        public void SetData(string recipientData)
        {
            Data = recipientData;
        }

        public override string ToString()
        {
            return Data;
        }

        public virtual int GetMissionId()
        {
            return (int) RecipientType;
        }
    }
}
