/*
 * Settable strings for flight log id, scheduled departure, tail number, aircraft type and airport
 * ICAO.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload
{
    public interface IEDocumentUploadItem
    {
        string FlightLogId { get; set; }
        string SchTimeDep { get; set; }
        string TailNumber { get; set; }
        string AcftType { get; set; }
        string AirportIcao { get; set; }
    }
}
