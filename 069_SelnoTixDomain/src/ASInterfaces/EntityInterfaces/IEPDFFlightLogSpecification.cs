/*
 * Exposes only a read-only PPS text for a PDF flight log.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEPDFFlightLogSpecification
    {
        string PPSText { get; }
    }
}
