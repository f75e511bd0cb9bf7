using System.ServiceModel;

namespace GarneRixWebService.Interfaces
{
    /// <summary>
    /// How a client reaches the internet: no proxy of its own, a configured proxy, or the system's.
    /// </summary>
    public enum WebServiceProxyMode
    {
        None,
        UseProxy,
        AutoProxy
    }

    public interface IWebServiceProxySpecification
    {
        WebServiceProxyMode ProxyMode { get; set; }
        int ProxyPort { get; set; }
        string ProxyAddress { get; set; }
        bool UseProxyAuthentication { get; set; }
        string ProxyUser { get; set; }
        string ProxyPassword { get; set; }
        bool UseSystemProxy { get; set; }
        void SetProxyPort(string proxyPortString);
        void SetProxyMode(string proxyModeString);
        void SetUseProxyAuthentication(string useProxyAuthenticationString);
        void SetUseSystemProxy(string useSystemProxyString);
    }

    public interface IWebServiceSpecification
    {
        bool UseUserAuthentication { get; set; }
        string Url { get; set; }
        double TimeOut { get; set; }
        long MaxReceivedMessageSize { get; set; }
        int MaxBufferSize { get; set; }
        int ReaderQuotasMaxDepth { get; set; }
        int ReaderQuotasMaxArrayLength { get; set; }
        int ReaderQuotasMaxStringContentLength { get; set; }
        IWebServiceProxySpecification WebServiceProxySpecification { get; set; }
    }

    /// <summary>
    /// A factory that builds the WCF client of one service contract.
    /// </summary>
    public interface IWebServiceFactory<TChannel> where TChannel : class
    {
        IWebServiceSpecification WebServiceSpecification { get; set; }
        ClientBase<TChannel> CreateWebServiceClient();
    }
}
