/*
 * Entry point for callers. Registration builds a WebServiceSpecification from a URL (the argument
 * or an app setting), a fixed timeout and user authentication turned on. It then maps the factory
 * interface to RunwayAnalysisGarneRixServiceFactory in the shared Unity container. Each later
 * GetRunwayAnalysisGarneRixService call resolves a factory from that mapping and asks it for a new
 * service wrapper.
 */
using System;
using System.Configuration;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using GarneRixWebService.WebServiceSpecification;
using Unity;
using Unity.Injection;

namespace GarneRixWebService
{
    public static class WebServiceFactoryFacade
    {
        /// <summary>
        /// Only the URL, the timeout and the authentication flag are set here. Size limits and
        /// proxy settings keep the WebServiceSpecification defaults.
        /// </summary>
        private static WebServiceSpecification.WebServiceSpecification CreateServiceSpecification(string url, double timeOut, bool useUserAuthentication)
        {
            var specification = new WebServiceSpecification.WebServiceSpecification()
            {
                UseUserAuthentication = useUserAuthentication,
                Url = url,
                TimeOut = timeOut
            };

            return specification;
        }

        /// <summary>
        /// Returns true or throws; it never returns false. Call it before
        /// GetRunwayAnalysisGarneRixService.
        /// </summary>
        public static bool RegisterRunwayAnalysisGarneRixService(string iUrl = null)
        {
            try
            {
                var urlToUse = iUrl;

                // An explicit URL wins. A null or empty one falls back to the app setting, and if
                // that is empty too, registration throws instead of registering.
                if (string.IsNullOrEmpty(urlToUse))
                {
                    urlToUse = ConfigurationManager.AppSettings["RunwayAnalysisGarneRixServiceeEndpointAddress"];
                    if (string.IsNullOrEmpty(urlToUse))
                        throw new Exception("The URL for the RunwayAnalysisGarneRix Service is missing");
                }

                // The value goes into TimeOut, which CreateBasicHttpBinding reads as milliseconds,
                // so the send timeout comes out as 310 seconds.
                var serviceTimeOutInSeconds = 310000;
                var serviceSpecification = CreateServiceSpecification(urlToUse, serviceTimeOutInSeconds, true);

                // Unity builds a new factory on each Resolve, and every one gets this same
                // specification instance. Registering again replaces the mapping with a new
                // specification.
                WebServiceFactoryContainer.WebServiceFactories.RegisterType<IRunwayAnalysisGarneRixServiceFactory, RunwayAnalysisGarneRixServiceFactory>(
                    new InjectionConstructor(serviceSpecification));

                return true;
            }
            catch (Exception)
            {
                throw;
            }
        }

        public static IRunwayAnalysisGarneRixService GetRunwayAnalysisGarneRixService(string userName, string passWord)
        {
            // Each call produces a new client inside a RunwayAnalysisGarneRixService, which
            // implements IDisposable. Disposing it is what closes or aborts that client's channel.
            return WebServiceFactoryContainer.WebServiceFactories.Resolve<IRunwayAnalysisGarneRixServiceFactory>().GetRunwayAnalysisGarneRixService(userName, passWord);
        }
    }
}
