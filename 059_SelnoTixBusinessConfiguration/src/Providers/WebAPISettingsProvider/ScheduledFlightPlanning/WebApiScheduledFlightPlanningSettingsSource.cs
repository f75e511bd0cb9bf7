/*
 * Configuration source that builds a new WebApiScheduledFlightPlanningSettingsProvider from the
 * stored options on every build, so each root owns its own provider, timer and HTTP client.
 */
using Microsoft.Extensions.Configuration;

namespace SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider.ScheduledFlightPlanning
{
    public class WebApiScheduledFlightPlanningSettingsSource : IConfigurationSource
    {
        private readonly WebApiSettingsOptions _options;

        public WebApiScheduledFlightPlanningSettingsSource(WebApiSettingsOptions options)
        {
            _options = options;
        }

        public IConfigurationProvider Build(IConfigurationBuilder builder) => new WebApiScheduledFlightPlanningSettingsProvider(_options);
    }
}
