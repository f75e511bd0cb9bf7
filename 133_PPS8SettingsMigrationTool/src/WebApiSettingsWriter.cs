/*
 * Posts a settings object as JSON to a configuration Web API endpoint and returns the
 * configuration unwrapped from the response envelope. Each WriteSettings call first gets a bearer
 * token through the token service and sets it on the instance's HttpClient. Only a 200 OK response
 * is deserialized, and all other statuses are logged to the console and give null.
 */
using System;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider;
using SelnoTix.Configuration.Contracts;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using Newtonsoft.Json;

namespace PPS8SettingsMigrationTool
{
    public class WebApiSettingsWriter<T> where T : class
    {
        private readonly ITokenService _tokenService;
        /// <summary>
        /// One client per writer. Its default Authorization header is replaced on every write.
        /// </summary>
        private readonly HttpClient _httpClient;
        private readonly WebApiSettingsOptions _options;
        private readonly string _configurationEndPoint;

        public WebApiSettingsWriter(WebApiSettingsOptions options, string configurationEndPoint)
        {
            this._options = options;
            this._configurationEndPoint = configurationEndPoint;

            this._tokenService = WebServiceFactoryFacade.GetTokenService();

            this._httpClient = new HttpClient();
        }

        public async Task<T> WriteSettings(T obj)
        {
            // Authorization runs before every post, so each write requests a fresh token. A null
            // token raises AuthenticationException.
            if (await AuthorizeHttpClient() == false)
            {
                throw new System.Security.Authentication.AuthenticationException("Authorization failed - user is not authorized");
            }

            var url = _options.ConfigurationApiEndPoint + _configurationEndPoint;

            var content = new StringContent(JsonConvert.SerializeObject(obj),
                Encoding.UTF8, "application/json");

            var response = await _httpClient.PostAsync(url, content);

            string responseContent = await response.Content.ReadAsStringAsync();

            T data = null;

            // Any status other than 200, including other success codes such as 201, takes the
            // error branch and returns null.
            if (response.StatusCode == HttpStatusCode.OK)
            {
                var data1 = JsonConvert.DeserializeObject<ConfigurationEnvelope<T>>(responseContent);

                // Only the Configuration part of the envelope is returned. The whole envelope is
                // printed just for console output.
                data = data1.Configuration;

                Console.WriteLine("\nSettings contract with envelope:");
                Console.WriteLine(JsonConvert.SerializeObject(data1, Formatting.Indented));
            }
            else
            {
                var message = string.IsNullOrEmpty(responseContent) ? "" : $" - {responseContent}";
                Console.WriteLine($"An error occured: {response.StatusCode}{message}");
            }

            return data;
        }

        private async Task<bool> AuthorizeHttpClient()
        {
            IPPSTokenResponse tokenResponse = await this._tokenService.GetToken(_options.User.UserName, _options.User.UserName);

            if (tokenResponse == null)
            {
                Console.WriteLine("Couldn't obtain valid token for user");
                return false;
            }

            // Setting the default header makes the token apply to every later request from this
            // client.
            _httpClient.DefaultRequestHeaders.Authorization = new System.Net.Http.Headers.AuthenticationHeaderValue("Bearer", tokenResponse.AccessToken);
            Console.WriteLine($"Access token acquired");

            return true;
        }
    }
}
