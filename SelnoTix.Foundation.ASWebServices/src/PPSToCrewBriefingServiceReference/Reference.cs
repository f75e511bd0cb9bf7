// Client proxy of the PPS-to-crew-briefing service: worldwide METAR, TAF and LTA text, one
// "ICAO;text" line per station; the user's password check, the account's FMS upload counter, the
// machine's user info and the e-mails that the crew-briefing back end sends.
namespace SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference
{
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/ppstocrewbriefing")]
    public interface IPPSToCrewBriefing
    {
        [OperationContract] string GetAllMetarsExcludeInvalidChars();
        [OperationContract] string GetAllTafs();
        [OperationContract] string GetAllLtas();
        [OperationContract] string ValidatePassword(string userName, string password);
        [OperationContract] short GetUniqueFspUploadNumberCounter(string accountName, string userName, string password);
        [OperationContract] void SaveUserInfo(string machineName, string windowsUserName, string operatingSystem);
        [OperationContract] bool SendEmailWithMachineAndAppName(string userName, string password, string toAddress, string returnAddress, string subject, string message, string machineName, string appName);
        [OperationContract] RouteOptimizationUnit[] GetRouteOptimizationUnits();
        [OperationContract] RouteOptimizationStatusCode[] GetRouteOptimizationStatusCodes();
        [OperationContract] RouteOptimizationResultCode[] GetRouteOptimizationResultCodes();
        [OperationContract] OptimizedRoute[] GetOptimizedRoutesList(string accountName, string userName, string password);
        [OperationContract] OptimizedRoute GetOptimizedRoute(string accountName, string userName, string password, int flightLogId);
        [OperationContract] void SetCBAUTOMAN(int flightLogId, string autoMan);
    }

    public class PPSToCrewBriefingClient : ClientBase<IPPSToCrewBriefing>, IPPSToCrewBriefing
    {
        public PPSToCrewBriefingClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public string GetAllMetarsExcludeInvalidChars() => Channel.GetAllMetarsExcludeInvalidChars();
        public string GetAllTafs() => Channel.GetAllTafs();
        public string GetAllLtas() => Channel.GetAllLtas();
        public string ValidatePassword(string userName, string password) => Channel.ValidatePassword(userName, password);
        public short GetUniqueFspUploadNumberCounter(string accountName, string userName, string password) => Channel.GetUniqueFspUploadNumberCounter(accountName, userName, password);
        public void SaveUserInfo(string machineName, string windowsUserName, string operatingSystem) => Channel.SaveUserInfo(machineName, windowsUserName, operatingSystem);
        public bool SendEmailWithMachineAndAppName(string userName, string password, string toAddress, string returnAddress, string subject, string message, string machineName, string appName)
            => Channel.SendEmailWithMachineAndAppName(userName, password, toAddress, returnAddress, subject, message, machineName, appName);
        public RouteOptimizationUnit[] GetRouteOptimizationUnits() => Channel.GetRouteOptimizationUnits();
        public RouteOptimizationStatusCode[] GetRouteOptimizationStatusCodes() => Channel.GetRouteOptimizationStatusCodes();
        public RouteOptimizationResultCode[] GetRouteOptimizationResultCodes() => Channel.GetRouteOptimizationResultCodes();
        public OptimizedRoute[] GetOptimizedRoutesList(string accountName, string userName, string password) => Channel.GetOptimizedRoutesList(accountName, userName, password);
        public OptimizedRoute GetOptimizedRoute(string accountName, string userName, string password, int flightLogId) => Channel.GetOptimizedRoute(accountName, userName, password, flightLogId);
        public void SetCBAUTOMAN(int flightLogId, string autoMan) => Channel.SetCBAUTOMAN(flightLogId, autoMan);
    }
}
