/*
 * Holds the base PDF request fields as strings: flight name, STD, and departure and destination
 * airports.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEPDFRequestData
    {
        string FltName { get; set; }
        string STD { get; set; }
        string DepAPT { get; set; }
        string DestAPT { get; set; }
    }
}
