/*
 * Holds proxy settings and provides setters that parse text values, such as configuration strings,
 * into the typed properties that SetupWebProxy reads.
 */
using GarneRixWebService.Interfaces;

namespace GarneRixWebService.WebServiceSpecification
{
    public class WebServiceProxySpecification : IWebServiceProxySpecification
    {
        public WebServiceProxyMode ProxyMode { get; set; }

        public int ProxyPort { get; set; }

        public string ProxyAddress { get; set; }

        public bool UseProxyAuthentication { get; set; }

        public string ProxyUser { get; set; }

        public string ProxyPassword { get; set; }

        public bool UseSystemProxy { get; set; }

        /// <summary>
        /// Null, empty or non-numeric text leaves ProxyPort unchanged, which is 80 when
        /// WebServiceSpecification created this object. "8080" sets the port to 8080.
        /// </summary>
        public void SetProxyPort(string proxyPortString)
        {
            if (string.IsNullOrEmpty(proxyPortString))
                return;

            if (int.TryParse(proxyPortString, out int proxyPort))
                ProxyPort = proxyPort;
        }

        /// <summary>
        /// Matching ignores case. "yes" gives UseProxy, "Auto" gives AutoProxy, any other non-empty
        /// text such as "no" gives None, and null or empty leaves the mode as it was.
        /// </summary>
        public void SetProxyMode(string proxyModeString)
        {
            if (string.IsNullOrEmpty(proxyModeString))
                return;

            switch (proxyModeString.ToUpperInvariant())
            {
                case "YES":
                    ProxyMode = WebServiceProxyMode.UseProxy;
                    break;

                case "AUTO":
                    ProxyMode = WebServiceProxyMode.AutoProxy;
                    break;

                default:
                    ProxyMode = WebServiceProxyMode.None;
                    break;
            }
        }

        /// <summary>
        /// Unlike the port and mode setters, this one always overwrites. Only "YES", in any case,
        /// gives true; null, empty or any other text gives false.
        /// </summary>
        public void SetUseProxyAuthentication(string useProxyAuthenticationString)
        {
            UseProxyAuthentication = (!string.IsNullOrEmpty(useProxyAuthenticationString)
                                      && useProxyAuthenticationString.ToUpperInvariant() == "YES");
        }

        /// <summary>
        /// Uses the same rule as SetUseProxyAuthentication, so "Yes" turns on the system proxy in
        /// AutoProxy mode and anything else turns it off.
        /// </summary>
        public void SetUseSystemProxy(string useSystemProxyString)
        {
            UseSystemProxy = (!string.IsNullOrEmpty(useSystemProxyString)
                              && useSystemProxyString.ToUpperInvariant() == "YES");
        }
    }
}
