using System.Collections.Generic;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.USRouteServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// Pass-through to the US route client; the user is sent as its user name and password.
    /// </summary>
    public class USRouteService : WebServiceClientOwner<USRouteClient>, IUSRouteService
    {
        private readonly IUser m_User;

        public USRouteService(USRouteClient client, IUser user) : base(client)
        {
            m_User = user;
        }

        public List<StoredRoute> FindRoutes(string departureAirport, string destinationAirport) =>
            (Client.FindRoutes(m_User.UserName.UserName, m_User.Password, departureAirport, destinationAirport) ?? new StoredRoute[0]).ToList();
    }
}
