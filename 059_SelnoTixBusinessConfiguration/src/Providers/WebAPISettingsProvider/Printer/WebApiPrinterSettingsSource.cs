/*
 * Configuration source that hands its stored options to a new WebApiPrinterSettingsProvider on
 * every build, so each root gets its own timer and HTTP client.
 */
using Microsoft.Extensions.Configuration;

namespace SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider.Printer
{
    public class WebApiPrinterSettingsSource : IConfigurationSource
    {
        private readonly WebApiSettingsOptions _options;

        public WebApiPrinterSettingsSource(WebApiSettingsOptions options)
        {
            _options = options;
        }

        public IConfigurationProvider Build(IConfigurationBuilder builder) => new WebApiPrinterSettingsProvider(_options);
    }
}
