/*
 * Base for providers fed by a settings web API. A timer polls through a WebApiSettingsRetriever,
 * and each received object is written into keys by the subclass, saved to the offline cache and
 * announced with OnReload. When a poll fails or takes over five seconds, the cached object is
 * replayed instead. Load starts the timer and blocks until the first poll ends, so the root has
 * data before Build returns.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using SelnoTix.Utility.ASErrorHandling;
using Microsoft.Extensions.Configuration;

namespace SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider
{
    public abstract class WebApiSettingsProvider<T> : ConfigurationProvider, IDisposable where T : class
    {
        private readonly WebApiSettingsRetriever<T> _retriever;
        private readonly AutoResetEvent _autoEvent;
        private readonly Timer _stateTimer;
        private readonly WebApiSettingsOptions _options;
        private readonly WebAPISettingsCacher<T> _cache;

        protected abstract void SaveSettings(T settings);
        private static readonly ASLog _log = ASLogManager.Instance.GetLogger(typeof(WebApiSettingsRetriever<>));

        protected WebApiSettingsProvider(WebApiSettingsOptions options, string apiMethod)
        {
            _retriever = new WebApiSettingsRetriever<T>(options, apiMethod, DataReceived);
            _cache = new WebAPISettingsCacher<T>(options.OfflineCachingFolder, options.OfflineCachingExpiration);

            _options = options;
            _autoEvent = new AutoResetEvent(false);
            // Created dormant, since -1 means never; Load starts it.
            _stateTimer = new Timer(TriggeredReload, null, -1, -1);
        }

        /// <summary>
        /// Shared by the retriever's callback and the cache fallback; OnReload is what lets Config
        /// evict its bound configuration.
        /// </summary>
        private void DataReceived(T settings)
        {
            SaveSettings(settings);
            _cache.CacheData(settings);
            OnReload();
        }

        public override void Load()
        {
            _autoEvent.Reset();
            // Due time zero fires the first poll at once, then every ReloadInterval.
            _stateTimer.Change(TimeSpan.Zero, _options.ReloadInterval);
            // Hard wait for loading the data: GET has to be available directly
            _autoEvent.WaitOne();
        }

        /// <summary>
        /// async void, so an exception after the await is caught and logged here. The finally
        /// still releases Load.
        /// </summary>
        private async void TriggeredReload(object state)
        {
            try
            {
                // RequestSettings stops waiting after five seconds, but the retrieval keeps
                // running and may still deliver data through DataReceived later.
                var settingsRequestSucceeded = await RequestSettings();
                if (!settingsRequestSucceeded)
                {
                    _log.Warning($"User '{_options.User.UserName}': Could not retrieve settings, loading from cache");
                    RetrieveSettingsFromCache();
                    return;
                }
            }
            catch (Exception ex)
            {
                _log.Warning($"Settings reload failed: {ex}");
            }
            finally
            {
                // Set can race with Dispose closing the event, so that exception is ignored.
                try
                {
                    _autoEvent.Set();
                }
                catch (ObjectDisposedException)
                {
                }
            }
        }

        private async Task<bool> RequestSettings()
        {
            var timeout = TimeSpan.FromSeconds(5);
            var timeoutTask = Task.Delay(timeout);
            var retrieveSettings = _retriever.CheckForUpdates();

            // WhenAny returns the first finished task, so matching it against the delay tells
            // whether five seconds passed first.
            var isTimedOut = await Task.WhenAny(timeoutTask, retrieveSettings) == timeoutTask;
            if (isTimedOut)
                return false;

            // Anything but SettingsStillValid counts as failure and triggers the cache fallback.
            // This includes UpdateInitiated, which comes when the download returned nothing.
            // Result does not block here, because the task has finished.
            if (retrieveSettings.Result != UpdateCheckResult.SettingsStillValid)
                return false;

            return true;
        }

        private void RetrieveSettingsFromCache()
        {
            var cachedSettings =_cache.RetrieveData();
            if (cachedSettings != null)
                DataReceived(cachedSettings);
        }

        public void Dispose()
        {
            _autoEvent?.Dispose();
            _stateTimer?.Dispose();
        }
    }
}
