using GarneRixWebService.Interfaces;
using Unity;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// The suite's one web service factory container: the same Unity container that
    /// GarneRixWebService's facade registers into, so every factory is found in one place.
    /// </summary>
    public static class WebServiceFactoryContainer
    {
        public static UnityContainer WebServiceFactories
        {
            get { return GarneRixWebService.WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories; }
            set { GarneRixWebService.WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories = value; }
        }

        public static IWebServiceFactory<TChannel> GetFactory<TChannel>() where TChannel : class
        {
            return GarneRixWebService.WebServiceFactory.WebServiceFactoryContainer.GetFactory<TChannel>();
        }
    }
}
