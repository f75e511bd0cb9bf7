/*
 * Hands out control panel services. The specification from the constructor lives in the base
 * class, CreateSpecificClient gives the base a ControlPanelClient for its binding and endpoint,
 * and GetControlPanelService wraps the client from CreateWebServiceClient in a new
 * ControlPanelService.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.ControlPanelServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds ControlPanelClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class ControlPanelServiceFactory : WebServiceFactoryBase<IControlPanel>, IWebServiceFactory<IControlPanel>, IControlPanelServiceFactory
    {
        public ControlPanelServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        /// <summary>
        /// Only the concrete type is chosen here; the binding and endpoint arrive as parameters.
        /// </summary>
        protected override ClientBase<IControlPanel> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new ControlPanelClient(binding, endpoint);
        }

        public IControlPanelService GetControlPanelService()
        {
            return new Services.ControlPanelService((ControlPanelClient)CreateWebServiceClient());
        }
    }
}
