/*
 * Wraps the WX data client: each member forwards to it, unpacking the user into the name string
 * and password the client takes, and the interface can also reach the client itself.
 */
using System.Data;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.WXDataServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class WXDataService : WebServiceClientOwner<WXDataClient>, IWXDataService
    {
        public WXDataService(WXDataClient client) : base(client)
        {
        }

        WXDataClient IWXDataService.Client => Client;
        public string TestConnect(string text) => Client.TestConnect(text);
        public void LoadWXForAllAptICAOsInAnAreaAsync(DataSet aptICAOs, IUser user) => Client.LoadWXForAllAptICAOsInAnAreaAsync(aptICAOs, user.UserNameString, user.Password);
        /// <summary>
        /// The wrapper takes the user first, while the client wants the ICAO first and the
        /// credentials after it.
        /// </summary>
        public string GetWXForAptICAO(IUser user, string aptICAO) => Client.GetWXForAptICAO(aptICAO, user.UserNameString, user.Password);
    }
}
