/*
 * A configuration source that stores a file path and reload interval, throws on a null path at
 * construction, and builds a new PPSStamDataProvider on each Build call; the builder argument is
 * not used.
 */
using System;
using Microsoft.Extensions.Configuration;

namespace SelnoTix.Business.Configuration.Providers.PPSStamDataProvider
{
    public class PPSStamDataSource : IConfigurationSource
    {
        private readonly string filePath;
        private readonly TimeSpan reloadInterval;

        public PPSStamDataSource(string filePath, TimeSpan reloadInterval)
        {
            this.filePath = filePath ?? throw new ArgumentNullException(nameof(filePath));
            this.reloadInterval = reloadInterval;
        }

        public IConfigurationProvider Build(IConfigurationBuilder builder) => new PPSStamDataProvider(filePath, reloadInterval);
    }
}
