/*
 * Stores one JSON-serialized object of type T in a file cache under the given folder, keyed by T's
 * full type name. The web-API providers read it back as their offline fallback.
 */
using System;
using System.Runtime.Caching;
using Newtonsoft.Json;

namespace SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider
{
    public class WebAPISettingsCacher<T> where T : class
    {
        protected string OptionsOfflineCachingFolder { get; }
        private readonly FileCache _cache;
        private readonly TimeSpan _expiration;
        private readonly string cacheKey;

        /// <summary>
        /// A new policy is made for each write, so the absolute expiry counts from each CacheData
        /// call; with 24 hours, data written at 08:00 expires at 08:00 the next day.
        /// </summary>
        private CacheItemPolicy Policy => new CacheItemPolicy
        {
            AbsoluteExpiration = DateTimeOffset.Now + _expiration
        };

        public WebAPISettingsCacher(string offlineCachingFolder, TimeSpan expiration)
        {
            OptionsOfflineCachingFolder = offlineCachingFolder;
            _cache = new FileCache(offlineCachingFolder, false, expiration);
            _expiration = expiration;
            cacheKey = typeof(T).ToString();
        }

        public void CacheData(T data)
        {
            var serializedData = JsonConvert.SerializeObject(data);
            var cachedData = new CacheItem(cacheKey, serializedData);
            _cache.Set(cachedData, Policy);
        }
        
        /// <summary>
        /// Returns null when the cache holds nothing under the key, or holds something other than a
        /// string.
        /// </summary>
        public T RetrieveData()
        {
            var cachedData = _cache.Get(cacheKey);

            if (cachedData is string serializedData)
            {
                return JsonConvert.DeserializeObject<T>(serializedData);
            }
            
            return null;
        }
    }
}
