/*
 * Turns an IWebServiceSpecification into a configured WCF client for channel type TChannel.
 * CreateWebServiceClient runs its steps in order: parse the URL into an endpoint, choose the
 * security mode from the URL scheme and the authentication flag, size and time the binding from
 * the specification, set up proxying, then pass the binding and endpoint to the subclass's
 * CreateSpecificClient. WebServiceSpecification must be assigned first, since every step reads it.
 * Proxy setup changes WebRequest.DefaultWebProxy, a static setting that affects the whole process,
 * not just this binding.
 */
using System;
using System.Net;
using System.ServiceModel;
using GarneRixWebService.Interfaces;

namespace GarneRixWebService.WebServiceFactory
{
    public abstract class WebServiceFactoryBase<TChannel> where TChannel : class
    {
        /// <summary>
        /// Read again on every CreateWebServiceClient call, so a change affects only clients
        /// created after it.
        /// </summary>
        public IWebServiceSpecification WebServiceSpecification { get; set; }

        public virtual ClientBase<TChannel> CreateWebServiceClient()
        {
            try
            {
                // EndpointAddress rejects a null or malformed Url, so a bad URL fails here before
                // any binding is built.
                var endpoint = CreateEndpoint(WebServiceSpecification.Url);
                var useHttpsScheme = IsHttpsScheme(endpoint);
                var useUserAuthentication = WebServiceSpecification.UseUserAuthentication;
                var binding = CreateBasicHttpBinding(useHttpsScheme, useUserAuthentication);

                return CreateSpecificClient(binding, endpoint);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        protected abstract ClientBase<TChannel> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint);

        protected EndpointAddress CreateEndpoint(string url)
        {
            return new EndpointAddress(url);
        }

        protected bool IsHttpsScheme(EndpointAddress endpoint)
        {
            return endpoint.Uri.Scheme.StartsWith("https");
        }

        protected BasicHttpBinding CreateBasicHttpBinding(bool useHttpsScheme, bool useUserAuthentication = false, int overrideTimeOutInSeconds = 0)
        {
            // TimeOut is read as milliseconds, so 310000 gives 310 s. A positive override is given
            // in seconds and replaces it, so 30 gives 30 s. Only SendTimeout is set; the other
            // binding timeouts keep their defaults.
            TimeSpan timeOut = TimeSpan.FromMilliseconds(WebServiceSpecification.TimeOut);

            var binding = new BasicHttpBinding();

            if (overrideTimeOutInSeconds > 0)
            {
                timeOut = TimeSpan.FromSeconds(overrideTimeOutInSeconds);
            }
            binding.SendTimeout = timeOut;

            // The message and reader quotas are copied as they are from the specification, whose
            // constructor sets most of them to Int32.MaxValue.
            binding.MaxReceivedMessageSize = WebServiceSpecification.MaxReceivedMessageSize;
            binding.MaxBufferSize = WebServiceSpecification.MaxBufferSize;
            binding.ReaderQuotas.MaxDepth = WebServiceSpecification.ReaderQuotasMaxDepth;
            binding.ReaderQuotas.MaxArrayLength = WebServiceSpecification.ReaderQuotasMaxArrayLength;
            binding.ReaderQuotas.MaxStringContentLength = WebServiceSpecification.ReaderQuotasMaxStringContentLength;

            // Plain http keeps BasicHttpBinding's default of no security. https uses transport
            // security, which becomes TransportWithMessageCredential, sending a user name and
            // password in the message, when authentication is requested.
            if (useHttpsScheme)
            {
                binding.Security.Mode = BasicHttpSecurityMode.Transport;

                if (useUserAuthentication)
                {
                    binding.Security.Mode = BasicHttpSecurityMode.TransportWithMessageCredential;
                    binding.Security.Message.ClientCredentialType = BasicHttpMessageCredentialType.UserName;
                }
            }

            SetupWebProxy(binding);

            return binding;
        }

        protected void SetupWebProxy(BasicHttpBinding binding)
        {
            var webServiceProxySpecification = WebServiceSpecification.WebServiceProxySpecification;

            // UseProxy installs a WebProxy for ProxyAddress and ProxyPort, for example "proxy" and
            // 8080, as the process default and can add credentials to it. None leaves both the
            // binding and the default proxy untouched. AutoProxy, and any value not listed,
            // switches to the system proxy when UseSystemProxy is set and otherwise keeps whatever
            // default proxy is already installed.
            switch (webServiceProxySpecification.ProxyMode)
            {
                case WebServiceProxyMode.UseProxy:
                    {
                        binding.BypassProxyOnLocal = false;
                        binding.ProxyAddress = null;
                        // The binding carries no proxy address of its own. UseDefaultWebProxy
                        // makes it send through WebRequest.DefaultWebProxy, which is assigned
                        // next.
                        binding.UseDefaultWebProxy = true;
                       
                        WebRequest.DefaultWebProxy = new WebProxy(webServiceProxySpecification.ProxyAddress,
                                                                  webServiceProxySpecification.ProxyPort);

                        binding.ProxyAddress = null;
                        if (webServiceProxySpecification.UseProxyAuthentication)
                        {
                            WebRequest.DefaultWebProxy.Credentials 
                                = new NetworkCredential(webServiceProxySpecification.ProxyUser,
                                                        webServiceProxySpecification.ProxyPassword);
                        }
                        break;
                    }

                case WebServiceProxyMode.None:
                    {
                        break;
                    }

                case WebServiceProxyMode.AutoProxy:
                default:
                    {
                        binding.BypassProxyOnLocal = false;
                        binding.ProxyAddress = null;

                        if (webServiceProxySpecification.UseSystemProxy)
                        {
                            binding.UseDefaultWebProxy = true;

                            WebRequest.DefaultWebProxy = WebRequest.GetSystemWebProxy();
                            
                        }
                        else
                        {
                            binding.UseDefaultWebProxy = true;

                            WebRequest.DefaultWebProxy = WebRequest.DefaultWebProxy;
                        }
                        break;
                    }
            }
        }
    }
}
