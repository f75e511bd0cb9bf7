using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceSpecification
{
    /// <summary>
    /// The specification of one service endpoint (URL, timeout, quotas, proxy), as GarneRixWebService
    /// defines it.
    /// </summary>
    public class WebServiceSpecification : GarneRixWebService.WebServiceSpecification.WebServiceSpecification, IWebServiceSpecification
    {
    }

    public class WebServiceProxySpecification : GarneRixWebService.WebServiceSpecification.WebServiceProxySpecification, IWebServiceProxySpecification
    {
    }
}
