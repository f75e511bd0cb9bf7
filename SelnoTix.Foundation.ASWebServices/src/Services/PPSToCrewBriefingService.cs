using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class PPSToCrewBriefingService : WebServiceClientOwner<PPSToCrewBriefingClient>, IPPSToCrewBriefingService
    {
        public PPSToCrewBriefingService(PPSToCrewBriefingClient client) : base(client)
        {
        }

        public string GetAllMetarsExcludeInvalidChars() => Client.GetAllMetarsExcludeInvalidChars();
        public string GetAllTafs() => Client.GetAllTafs();
        public string GetAllLtas() => Client.GetAllLtas();
        public OptimizedRoute GetOptimizedRoute(ASInterfaces.UserInterfaces.IUser user, int crewBriefingId) => Client.GetOptimizedRoute(user.UserName.UserName, user.Password, crewBriefingId);
    }
}
