/*
 * Declares a factory interface for airport information that has no members.
 */
namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IAirportInformationServiceFactory
    {
    }
}
