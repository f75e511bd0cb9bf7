/*
 * Asks the web configurations API whether a contract's configuration changed since a given time,
 * and returns the answer, or any failure, as a WebConfigurationChanges instead of throwing.
 * GetChanges builds the query from the trimmed endpoint and the context, sends one GET under the
 * configured timeout, and reads the JSON body into the result.
 */
using System;
using System.IO;
using System.Net.Http;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces.WebConfigurations;

namespace SelnoTix.Foundation.ASWebServices.Services.WebConfigurations
{
    [DataContract]
    public class WebConfigurationChanges : IWebConfigurationChanges
    {
        /// <summary>
        /// Only this property is read from the JSON; a body without hasChanges leaves it false.
        /// </summary>
        [DataMember(Name = "hasChanges")]
        public bool HasChanges { get; set; }

        /// <summary>
        /// Not a data member, so parsing never sets it; only the error paths of GetChanges do.
        /// </summary>
        public bool IsError { get; set; }

        public string Error { get; set; }
    }

    /// <summary>
    /// Client of the web configurations API (JSON over HTTP): GET
    /// {endpoint}{ChangesSubPath}?contractName=..&amp;since=.. answers {"hasChanges": true|false}.
    /// </summary>
    public class WebConfigurationsService : IWebConfigurationsService
    {
        private readonly string m_Endpoint;
        private readonly TimeSpan m_TimeOut;

        public WebConfigurationsService(string endpoint, TimeSpan timeOut)
        {
            // All trailing slashes are removed, so "x//" becomes "x" before the sub-path is
            // appended.
            m_Endpoint = endpoint.TrimEnd('/');
            m_TimeOut = timeOut;
        }

        public IWebConfigurationChanges GetChanges(IUser user, IWebConfigurationsContext context)
        {
            // Built before the try, so a null context or ContractName throws to the caller. The
            // time goes to UTC, then to round-trip "o" text, then is escaped for the query string.
            string url = string.Format("{0}{1}?contractName={2}&since={3}", m_Endpoint, context.ChangesSubPath,
                                       Uri.EscapeDataString(context.ContractName),
                                       Uri.EscapeDataString(context.LastUpdatedDate.ToUniversalTime().ToString("o")));
            try
            {
                using (var client = new HttpClient { Timeout = m_TimeOut })
                using (HttpResponseMessage response = client.GetAsync(url).Result)
                {
                    if (!response.IsSuccessStatusCode)
                        return new WebConfigurationChanges { IsError = true, Error = string.Format("{0} {1}", (int)response.StatusCode, response.ReasonPhrase) };

                    using (Stream body = response.Content.ReadAsStreamAsync().Result)
                        return (WebConfigurationChanges)new DataContractJsonSerializer(typeof(WebConfigurationChanges)).ReadObject(body);
                }
            }
            catch (Exception ex)
            {
                // .Result wraps failures in AggregateException; GetBaseException reaches the
                // innermost one, such as the cancellation caused by the timeout, and its message
                // becomes Error.
                return new WebConfigurationChanges { IsError = true, Error = ex.GetBaseException().Message };
            }
        }
    }
}
