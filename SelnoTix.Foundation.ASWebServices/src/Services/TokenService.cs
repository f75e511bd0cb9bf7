using System.Threading.Tasks;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.TokenServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class TokenService : WebServiceClientOwner<TokenClient>, ITokenService
    {
        public TokenService(TokenClient client) : base(client)
        {
        }

        /// <summary>
        /// The call runs on the thread pool; a response without an access token counts as none.
        /// </summary>
        public Task<IPPSTokenResponse> GetToken(string userName, string password)
        {
            return Task.Run<IPPSTokenResponse>(() =>
            {
                TokenResponse response = Client.GetToken(userName, password);
                return string.IsNullOrEmpty(response?.AccessToken) ? null : response;
            });
        }
    }
}
