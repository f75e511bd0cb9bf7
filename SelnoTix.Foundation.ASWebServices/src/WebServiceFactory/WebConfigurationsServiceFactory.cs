/*
 * Builds a WebConfigurationsService from the specification's URL and timeout without using the WCF
 * client base class. Each GetWebConfigurationsService call returns a new service.
 */
using System;
using GarneRixWebService.Interfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces.WebConfigurations;
using SelnoTix.Foundation.ASWebServices.Services.WebConfigurations;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    public class WebConfigurationsServiceFactory : IWebConfigurationsServiceFactory
    {
        private readonly IWebServiceSpecification m_WebServiceSpecification;

        public WebConfigurationsServiceFactory(IWebServiceSpecification webServiceSpecification)
        {
            m_WebServiceSpecification = webServiceSpecification;
        }

        public IWebConfigurationsService GetWebConfigurationsService()
        {
            // TimeOut is read as milliseconds, so the facade's 60000 becomes a one-minute
            // TimeSpan.
            return new WebConfigurationsService(m_WebServiceSpecification.Url, TimeSpan.FromMilliseconds(m_WebServiceSpecification.TimeOut));
        }
    }
}
