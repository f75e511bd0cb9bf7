/*
 * Gives access to the crew briefing client for weather text, password checks, log and route
 * uploads, ETOPS data, route optimization lookups and version checks. Each method forwards to the
 * client operation of the same name. Methods that take an IUser read it with ?., so a null user or
 * account sends nulls instead of throwing, and they send the account name, user name and password
 * in that order. Other methods take the credentials as separate strings or need none.
 */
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
        /// <summary>
        /// Takes no arguments: it sends this machine's name, the current operating system user name
        /// and the OS version string, all read from System.Environment at the time of the call.
        /// </summary>
        public void SaveUserInfo() => Client.SaveUserInfo(System.Environment.MachineName, System.Environment.UserName, System.Environment.OSVersion.ToString());
        public bool SendEmailWithMachineAndAppName(string userName, string password, string toAddress, string returnAddress, string subject, string message, string machineName, string appName)
            => Client.SendEmailWithMachineAndAppName(userName, password, toAddress, returnAddress, subject, message, machineName, appName);
        public int UploadMainLog(string userName, string password, FlightInfo flightInfo, string mainLog) => Client.UploadMainLog(userName, password, flightInfo, mainLog);
        public bool UploadRecalcRoute(string userName, string password, FlightInfo flightInfo, string recalcRoute) => Client.UploadRecalcRoute(userName, password, flightInfo, recalcRoute);
        public FlightStatus GetFlightStatus(FlightInfo flightInfo) => Client.GetFlightStatus(flightInfo);
        public UploadFMSResult PPS8UploadFMS(string userName, string password, string uploadType, string flightName, string fmsText) => Client.PPS8UploadFMS(userName, password, uploadType, flightName, fmsText);
        /// <summary>
        /// Keyed only by the flight's Guid, while SetEtopsData also takes cbFlightlogId.
        /// </summary>
        public bool DeleteEtopsData(System.Guid flightGuid) => Client.DeleteEtopsData(flightGuid);
        /// <summary>
        /// The position is sent twice, as lat and lng strings and as latitude and longitude
        /// doubles, and both forms go through unchanged.
        /// </summary>
        public bool SetEtopsData(int cbFlightlogId, System.Guid flightGuid, string itemType, string airport, string pointName, string etpName, string lat, string lng, string time, double latitude, double longitude, int distance, int minutes)
            => Client.SetEtopsData(cbFlightlogId, flightGuid, itemType, airport, pointName, etpName, lat, lng, time, latitude, longitude, distance, minutes);
        /// <summary>
        /// Forwards sixteen positional arguments in the same order; since most are strings, a
        /// swapped pair would compile and reach the service unnoticed.
        /// </summary>
        public bool UploadTrayLog(string account, string user, System.DateTime uploaded, string aircraft, string aircraftType, string tail, int mtow, string route, string departure, string destination, string aircraftInUse, string departureTime, string cycle, string appVersion, int counter, string uploadInfo)
            => Client.UploadTrayLog(account, user, uploaded, aircraft, aircraftType, tail, mtow, route, departure, destination, aircraftInUse, departureTime, cycle, appVersion, counter, uploadInfo);
        /// <summary>
        /// This lookup and the two that follow take no credentials and return the client's arrays
        /// unchanged.
        /// </summary>
        public RouteOptimizationUnit[] GetRouteOptimizationUnits() => Client.GetRouteOptimizationUnits();
        public RouteOptimizationStatusCode[] GetRouteOptimizationStatusCodes() => Client.GetRouteOptimizationStatusCodes();
        public RouteOptimizationResultCode[] GetRouteOptimizationResultCodes() => Client.GetRouteOptimizationResultCodes();
        public OptimizedRoute[] GetOptimizedRoutesList(ASInterfaces.UserInterfaces.IUser user) => Client.GetOptimizedRoutesList(user?.CurrentAccount?.Name, user?.UserNameString, user?.Password);
        public OptimizedRoute GetOptimizedRoute(ASInterfaces.UserInterfaces.IUser user, int flightLogId) => Client.GetOptimizedRoute(user?.CurrentAccount?.Name, user?.UserNameString, user?.Password, flightLogId);
        /// <summary>
        /// Sets the CBAUTOMAN value of one flight log by its id, with no credentials.
        /// </summary>
        public void SetCBAUTOMAN(int flightLogId, string autoMan) => Client.SetCBAUTOMAN(flightLogId, autoMan);
        public string GetCBVersion(ASInterfaces.UserInterfaces.IUser user) => Client.GetCBVersion(user?.CurrentAccount?.Name, user?.UserNameString, user?.Password);
    }
}
