using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.TelemetryServiceReference;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Holds the process's one telemetry service, so items tracked from anywhere are flushed
    /// together; a service whose client has faulted is replaced on the next request.
    /// </summary>
    public class TelemetryServiceFactory : WebServiceFactoryBase<ITelemetry>, IWebServiceFactory<ITelemetry>, ITelemetryServiceFactory
    {
        private readonly object m_Lock = new object();
        private Services.TelemetryService m_Service;

        public TelemetryServiceFactory(string url)
        {
            WebServiceSpecification = new WebServiceSpecification.WebServiceSpecification { Url = url, TimeOut = WebServiceFactoryFacade.DefaultTimeOutInMilliseconds };
        }

        protected override ClientBase<ITelemetry> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new TelemetryClient(binding, endpoint);
        }

        public ITelemetryService GetTelemetryService()
        {
            lock (m_Lock)
            {
                if (m_Service == null || m_Service.IsFaulted)
                    m_Service = new Services.TelemetryService((TelemetryClient)CreateWebServiceClient());

                return m_Service;
            }
        }
    }
}
