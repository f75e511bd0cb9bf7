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
        public string ValidatePassword(string userName, string password) => Client.ValidatePassword(userName, password);
        public short GetUniqueFspUploadNumberCounter(ASInterfaces.UserInterfaces.IUser user) => Client.GetUniqueFspUploadNumberCounter(user?.CurrentAccount?.Name, user?.UserNameString, user?.Password);
        public void SaveUserInfo() => Client.SaveUserInfo(System.Environment.MachineName, System.Environment.UserName, System.Environment.OSVersion.ToString());
        public bool SendEmailWithMachineAndAppName(string userName, string password, string toAddress, string returnAddress, string subject, string message, string machineName, string appName)
            => Client.SendEmailWithMachineAndAppName(userName, password, toAddress, returnAddress, subject, message, machineName, appName);
        public RouteOptimizationUnit[] GetRouteOptimizationUnits() => Client.GetRouteOptimizationUnits();
        public RouteOptimizationStatusCode[] GetRouteOptimizationStatusCodes() => Client.GetRouteOptimizationStatusCodes();
        public RouteOptimizationResultCode[] GetRouteOptimizationResultCodes() => Client.GetRouteOptimizationResultCodes();
        public OptimizedRoute[] GetOptimizedRoutesList(ASInterfaces.UserInterfaces.IUser user) => Client.GetOptimizedRoutesList(user?.CurrentAccount?.Name, user?.UserNameString, user?.Password);
        public OptimizedRoute GetOptimizedRoute(ASInterfaces.UserInterfaces.IUser user, int flightLogId) => Client.GetOptimizedRoute(user?.CurrentAccount?.Name, user?.UserNameString, user?.Password, flightLogId);
        public void SetCBAUTOMAN(int flightLogId, string autoMan) => Client.SetCBAUTOMAN(flightLogId, autoMan);
    }
}
