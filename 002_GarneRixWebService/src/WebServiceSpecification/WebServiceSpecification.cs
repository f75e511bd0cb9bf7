/*
 * Holds the connection settings that WebServiceFactoryBase turns into a binding. The constructor
 * presets large message limits and a proxy specification.
 */
using System;
using GarneRixWebService.Interfaces;

namespace GarneRixWebService.WebServiceSpecification
{
    public class WebServiceSpecification : IWebServiceSpecification
    {
        public WebServiceSpecification()
        {
            UseUserAuthentication = false;
            MaxReceivedMessageSize = Int32.MaxValue;
            MaxBufferSize = Int32.MaxValue;
            // Every quota except the nesting depth is Int32.MaxValue, so the 32-level depth limit
            // is the one most likely to reject a reply.
            ReaderQuotasMaxDepth = 32;
            ReaderQuotasMaxArrayLength = Int32.MaxValue;
            ReaderQuotasMaxStringContentLength = Int32.MaxValue;

            // Set default proxy properties
            WebServiceProxySpecification = new WebServiceProxySpecification { ProxyPort = 80 };
        }

        public bool UseUserAuthentication { get; set; }

        public string Url { get; set; }

        /// <summary>
        /// CreateBasicHttpBinding reads this as milliseconds. The constructor leaves it at 0.
        /// </summary>
        public double TimeOut { get; set; }

        public long MaxReceivedMessageSize { get; set; }

        public int MaxBufferSize { get; set; }

        public int ReaderQuotasMaxDepth { get; set; }

        public int ReaderQuotasMaxArrayLength { get; set; }

        public int ReaderQuotasMaxStringContentLength { get; set; }

        /// <summary>
        /// SetupWebProxy reads this without a null check, so setting it to null makes client
        /// creation throw.
        /// </summary>
        public IWebServiceProxySpecification WebServiceProxySpecification { get; set; }
    }
}
