/*
 * Plain data holder for one uploaded document: names, size, recipient type, expiry and flight
 * fields. Every property is settable and unchecked, and AdditionalData starts null.
 */
using UploadDocuments.ViewModel.DocumentRecipients;
using System;

namespace UploadDocuments.ViewModel
{
    public class UploadedDocumentInfo
    {
        public string PPSName { get; set; }

        public string Description { get; set; }

        public string Guid { get; set; }

        public int Size { get; set; }

        public RecipientTypes RecipientType { get; set; }

        public DateTime ExpiresAt { get; set; }

        public string FlightLogId { get; set; }

        public string SchTimeDep { get; set; }

        public string AdditionalData { get; set; } = null;
    }
}
