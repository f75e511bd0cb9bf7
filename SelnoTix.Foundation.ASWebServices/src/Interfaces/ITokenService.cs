using System;
using System.Threading.Tasks;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface ITokenServiceFactory
    {
        ITokenService GetTokenService();
    }

    public interface ITokenService : IDisposable
    {
        /// <summary>
        /// An access token for the user, or null when the service gives none.
        /// </summary>
        Task<IPPSTokenResponse> GetToken(string userName, string password);
    }
}
