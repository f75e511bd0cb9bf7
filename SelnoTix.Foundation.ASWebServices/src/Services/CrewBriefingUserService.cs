/*
 * Passes a user name and password straight to the crew briefing user client and returns the user
 * record it replies with, unchanged.
 */
using SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class CrewBriefingUserService : WebServiceClientOwner<CrewBriefingUserClient>, ICrewBriefingUserService
    {
        public CrewBriefingUserService(CrewBriefingUserClient client) : base(client)
        {
        }

        public CBUser GetCBUser(string userName, string password) => Client.GetCBUser(userName, password);
    }
}
