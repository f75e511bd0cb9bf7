/*
 * Redeclares both GarneRixWebService specification interfaces under this namespace, adding no
 * members of their own.
 */
namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IWebServiceSpecification : GarneRixWebService.Interfaces.IWebServiceSpecification
    {
    }

    public interface IWebServiceProxySpecification : GarneRixWebService.Interfaces.IWebServiceProxySpecification
    {
    }
}
