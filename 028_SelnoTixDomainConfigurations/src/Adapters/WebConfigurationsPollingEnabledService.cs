using SelnoTix.Foundation.ASWebServices.Interfaces.WebConfigurations;
using SelnoTix.Foundation.ASWebServices.Services.WebConfigurations;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;

namespace SelnoTix.Domain.Configurations.Adapters {
    /// <summary>
    /// A Polling Service wrapping a Web Configurations Service.
    /// </summary>
    public class WebConfigurationsPollingEnabledService : IPollingDataReloadService {
        /// <summary>
        /// Adapts IWebConfigurationsService to the data reload polling interface.
        /// </summary>
        private readonly IWebConfigurationsService _webConfigurationsService;

        /// <summary>
        /// Initialize a Web Configuration Polling service.
        /// </summary>
        /// <param name="webConfigurationsService"></param>
        public WebConfigurationsPollingEnabledService(IWebConfigurationsService webConfigurationsService) {
            _webConfigurationsService = webConfigurationsService;
        }
        /// <summary>
        /// Get web configurations changes.
        /// </summary>
        /// <param name="dataReloadContext"></param>
        /// <returns></returns>
        public IDataReloadChanges GetChanges(IDataReloadContext dataReloadContext) {
            // Returns a changes objects
            IWebConfigurationChanges webConfigurationChanges = _webConfigurationsService.GetChanges(dataReloadContext.User, dataReloadContext.WebServiceContext as IWebConfigurationsContext);
            // Return a wrapped webservice instance
            return new DataReloadChanges {
                HasChanges = webConfigurationChanges.HasChanges,
                IsError = webConfigurationChanges.IsError,
                Error = webConfigurationChanges.Error
            };
        }

    }
}
