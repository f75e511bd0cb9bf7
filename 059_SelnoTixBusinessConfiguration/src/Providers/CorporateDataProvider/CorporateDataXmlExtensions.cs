/*
 * Adds a builder extension that registers a CorporateDataXmlSource for the given path and reload
 * interval, then returns the same builder so further sources can be chained.
 */
using SelnoTix.Business.Configuration.Providers.CorporateDataProvider;
using Microsoft.Extensions.Configuration;

namespace SelnoTix.Business.Configuration.Providers.CorporateDataProvider
{
    public static class CorporateDataXmlExtensions
    {
        public static IConfigurationBuilder AddCorporateDataXmlFile(this IConfigurationBuilder builder, string path, System.TimeSpan reloadInterval)
        {
            var source = new CorporateDataXmlSource(path, reloadInterval);
            builder.Add(source);

            return builder;
        }
    }
}
