/*
 * A configuration source that keeps a file path and reload interval and builds a new
 * CorporateDataXmlProvider from them; the builder argument is not used.
 */
using System;
using SelnoTix.Business.Configuration.Providers.CorporateDataProvider;
using Microsoft.Extensions.Configuration;

namespace SelnoTix.Business.Configuration.Providers.CorporateDataProvider
{
    public class CorporateDataXmlSource : IConfigurationSource
    {
        private readonly string filePath;
        private readonly TimeSpan reloadInterval;

        public CorporateDataXmlSource(string filePath, TimeSpan reloadInterval)
        {
            // A null path throws at construction, before any provider is built.
            this.filePath = filePath ?? throw new ArgumentNullException(nameof(filePath));
            this.reloadInterval = reloadInterval;
        }

        public IConfigurationProvider Build(IConfigurationBuilder builder) => new CorporateDataXmlProvider(filePath, reloadInterval);
    }
}
