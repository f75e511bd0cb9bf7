using System.Collections.Generic;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public partial class AMEXSYService : WebServiceClientOwner<AMEXSYClient>, IAMEXSYService
    {
        public AMEXSYService(AMEXSYClient client) : base(client)
        {
        }

        public List<FPLMessage> GetMsgsForFlight(IUser user, int fplId)
            => (Client.GetMsgsForFlight(user.UserNameString, user.Password, user.CurrentAccount?.ICAO_ID, fplId) ?? new FPLMessage[0]).ToList();
    }
}
