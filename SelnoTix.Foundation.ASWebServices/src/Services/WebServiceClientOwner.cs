using System;
using System.ServiceModel;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// Owns one WCF client for a service wrapper: disposing aborts a faulted client, else closes it, and aborts it
    /// when the close fails.
    /// </summary>
    public abstract class WebServiceClientOwner<TClient> : IDisposable where TClient : ICommunicationObject
    {
        protected WebServiceClientOwner(TClient client)
        {
            Client = client;
        }

        protected TClient Client { get; }

        public void Dispose()
        {
            if (Client == null)
                return;

            if (Client.State == CommunicationState.Faulted)
                Client.Abort();
            else
            {
                try
                {
                    Client.Close();
                }
                catch (CommunicationException)
                {
                    Client.Abort();
                }
                catch (TimeoutException)
                {
                    Client.Abort();
                }
            }
        }
    }
}
