/*
 * Holds the key fields that tie an uploaded document to a flight, tail number, aircraft type or
 * airport.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;

namespace ASDocumentUpload.Entity
{
    public class EDocumentUploadItem : IEDocumentUploadItem
    {
        /// <summary>
        /// Every field starts as an empty string. Upload types that set one or two fields leave the
        /// rest empty, not null.
        /// </summary>
        public EDocumentUploadItem()
        {
            FlightLogId = "";
            SchTimeDep = "";
            TailNumber = "";
            AcftType = "";
            AirportIcao = "";
        }
        public string FlightLogId { get; set; }
        public string SchTimeDep { get; set; }
        public string TailNumber { get; set; }
        public string AcftType { get; set; }
        public string AirportIcao { get; set; }
    }
}
