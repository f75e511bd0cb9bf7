/*
 * Immutable bundle passed to a user's web-API providers: credentials, API base address, poll
 * interval, and the account's offline cache folder with its expiry. Config shares one instance
 * between both providers it registers.
 */
using System;

namespace SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider
{
    public class WebApiSettingsOptions
    {
        public User User { get; }
        public string ConfigurationApiEndPoint { get; }
        public TimeSpan ReloadInterval { get; }
        public string OfflineCachingFolder { get; }
        public TimeSpan OfflineCachingExpiration { get; }

        public WebApiSettingsOptions(User user, string configurationApiEndPoint, TimeSpan reloadInterval, string offlineCachingFolder, TimeSpan offlineCachingExpiration)
        {
            User = user;
            ConfigurationApiEndPoint = configurationApiEndPoint;
            ReloadInterval = reloadInterval;
            OfflineCachingFolder = offlineCachingFolder;
            OfflineCachingExpiration = offlineCachingExpiration;
        }
    }
}
