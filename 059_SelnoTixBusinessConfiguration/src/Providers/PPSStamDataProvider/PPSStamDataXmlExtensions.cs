/*
 * Registers a PPSStamDataSource for the file and reload interval and returns the builder, so it
 * chains with the other Add calls.
 */
using System;
using Microsoft.Extensions.Configuration;

namespace SelnoTix.Business.Configuration.Providers.PPSStamDataProvider
{
    public static class PPSStamDataXmlExtensions
    {
        public static IConfigurationBuilder AddPPSStamDataFile(
            this IConfigurationBuilder builder, string path, TimeSpan reloadInterval)
        {
            var source = new PPSStamDataSource(path, reloadInterval);
            builder.Add(source);
            return builder;
        }
    }
}
