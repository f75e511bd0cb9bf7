/*
 * Fetches one settings contract of type T from the configuration API for a user. Each
 * CheckForUpdates gets a fresh bearer token and asks the updated-since endpoint whether T changed
 * since the last successful fetch. Only then does it download the contract and pass it to the
 * callback. The first call always downloads, because no fetch time is recorded yet. Failures are
 * logged and reported as a result value.
 */
using System;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Security.Authentication;
using System.Text;
using System.Threading.Tasks;
using SelnoTix.Configuration.Contracts;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using Newtonsoft.Json;

namespace SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider
{
    public class WebApiSettingsRetriever<T> where T : class
    {
        private readonly ITokenService _tokenService;
        private readonly HttpClient _httpClient;
        private readonly Action<T> _dataReceivedCallback;
        private readonly string _configurationEndPoint;
        private readonly WebApiSettingsOptions _options;
        /// <summary>
        /// MinValue means nothing has been received yet; the field is set to UTC time only after a
        /// successful download.
        /// </summary>
        private DateTime _lastDataReceived = DateTime.MinValue;

        private static readonly ASLog _log = ASLogManager.Instance.GetLogger(typeof(WebApiSettingsRetriever<>));

        public WebApiSettingsRetriever(WebApiSettingsOptions options, string configurationEndpoint, Action<T> dataReceived)
        {
            _options = options;
            _configurationEndPoint = configurationEndpoint;
            _tokenService = WebServiceFactoryFacade.GetTokenService();
            _httpClient = new HttpClient();
            _dataReceivedCallback = dataReceived;
        }

        /// <summary>
        /// Returns CheckFailed when authorization fails or anything throws, and UpdateInitiated
        /// when the download returned nothing. Otherwise it returns SettingsStillValid, whether or
        /// not new data was delivered.
        /// </summary>
        public async Task<UpdateCheckResult> CheckForUpdates()
        {
            try
            {
                if (!await AuthorizeHttpClient())
                {
                    return UpdateCheckResult.CheckFailed;
                }

                if (await SettingIsOutDated())
                {
                    var settings =  await LoadSettings();
                    if (settings == null)
                        return UpdateCheckResult.UpdateInitiated;

                    // Recorded before the callback, so if the callback throws, the time stays set
                    // and the next check asks only for changes after it.
                    _lastDataReceived = DateTime.UtcNow;
                    _dataReceivedCallback(settings);
                }
                
                return UpdateCheckResult.SettingsStillValid;
            }
            catch (Exception e)
            {
                _log.Warning($"Could not check for settings update", e);
                return UpdateCheckResult.CheckFailed;
            }
            
        }

        private async Task<bool> SettingIsOutDated()
        {
            if (_lastDataReceived == DateTime.MinValue)
            {
                // no data received yet
                return true;
            }
            
            // This path is fixed and shared by all contract types; the request body names the
            // contract instead.
            var updatedSinceEndpoint = $"{_options.ConfigurationApiEndPoint}/api/updated-since";

            var request = new UpdatedSinceContract[]
            {
                new UpdatedSinceContract { Since = _lastDataReceived, ContractName = typeof(T).Name }
            };

            var updatedSinceRequestAsString = JsonConvert.SerializeObject(request);

            var postData = new StringContent(updatedSinceRequestAsString, Encoding.UTF8, "application/json");
            var response = await _httpClient.PostAsync(updatedSinceEndpoint, postData);
            var body = await response.Content.ReadAsStringAsync();

            switch (response.StatusCode)
            {
                case System.Net.HttpStatusCode.OK:
                    return JsonConvert.DeserializeObject<bool>(body);
            }
            
            // Any status other than 200 counts as not outdated, so the current keys stay and the
            // result is SettingsStillValid.
            return false;
        }

        public async Task<T> LoadSettings()
        {
            _log.Info($"User '{_options.User.UserName}': Requesting settings: {typeof(T).Name}");
            // Authorizes again even when CheckForUpdates already did. A failure throws here, and
            // CheckForUpdates turns that into CheckFailed.
            var authorizationResult = await AuthorizeHttpClient();

            if (!authorizationResult)
            {
                throw new AuthenticationException("Authorization failed - user is not authorized");
            }

            // Appends the contract path to the base address, for example the printer provider's
            // /api/pps/printer/configuration.
            var endpoint = _options.ConfigurationApiEndPoint + _configurationEndPoint;
            var response = await _httpClient.GetAsync(endpoint);
            
            var body = await response.Content.ReadAsStringAsync();
            
            switch (response.StatusCode)
            {
                case System.Net.HttpStatusCode.OK:
                    return JsonConvert.DeserializeObject<T>(body);
                case System.Net.HttpStatusCode.NoContent:
                    _log.Warning($"User '{_options.User.UserName}' has no configuration");
                    break;
                case System.Net.HttpStatusCode.Forbidden:
                    _log.Warning($"User '{_options.User.UserName}' configuration not accessible");
                    break;
                default:
                    // Example: a 500 with body boom logs InternalServerError - boom; an empty body
                    // logs only the status name.
                    var error = $"{response.StatusCode}{(string.IsNullOrEmpty(body) ? "" : " - " + body)}";
                    _log.Warning($"User '{_options.User.UserName}': Could not retrieve configuration. Error: {error}");
                    break;
            }

            return null;
        }

        /// <summary>
        /// Requests a token with the user's name and password on every call and installs it as the
        /// default Bearer header of this retriever's HttpClient, which later requests then carry.
        /// </summary>
        private async Task<bool> AuthorizeHttpClient()
        {
            var token = await _tokenService.GetToken(_options.User.UserName, _options.User.Password);
            if (token == null)
            {
                _log.Warning($"Couldn't obtain valid token for user '{_options.User.UserName}'");
                return false;
            }

            _httpClient.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", token.AccessToken);
            _log.Debug($"Access token acquired for user '{_options.User.UserName}'");

            return true;
        }
    }
}
