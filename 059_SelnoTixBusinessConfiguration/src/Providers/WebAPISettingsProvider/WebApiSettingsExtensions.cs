/*
 * Chainable builder extensions that register the printer and scheduled flight planning web-API
 * sources. Null options throw at registration rather than later, when the source builds its
 * provider. Since later sources win on duplicate keys, call order sets precedence.
 */
using System;
using SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider.Printer;
using SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider.ScheduledFlightPlanning;
using Microsoft.Extensions.Configuration;

namespace SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider
{
    public static class WebApiSettingsExtensions
    {
        public static IConfigurationBuilder AddWebApiPrinterConfigurations(this IConfigurationBuilder configuration, WebApiSettingsOptions options)
        {
            if (options == null)
                throw new ArgumentNullException(nameof(options));

            configuration.Add(new WebApiPrinterSettingsSource(options));
            return configuration;
        }

        public static IConfigurationBuilder AddWebApiScheduledFlightPlanningConfigurations(
            this IConfigurationBuilder configuration, WebApiSettingsOptions options)
        {
            if (options == null)
                throw new ArgumentNullException(nameof(options));

            configuration.Add(new WebApiScheduledFlightPlanningSettingsSource(options));
            return configuration;
        }
    }
}
