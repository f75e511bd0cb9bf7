// Client proxy of the PPS-to-crew-briefing service: worldwide METAR, TAF and LTA text, one
// "ICAO;text" line per station; the user's password check, the account's FMS upload counter, the
// machine's user info and the e-mails that the crew-briefing back end sends.
namespace SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference
{
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>
    /// Action names come from this namespace, the interface name and each method name, so none of
    /// them can be renamed without breaking calls.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/ppstocrewbriefing")]
    public interface IPPSToCrewBriefing
    {
        /// <summary>
        /// Each of these three calls returns the whole worldwide set in one string, so the
        /// binding's MaxReceivedMessageSize and reader quotas must allow the full reply, or the
        /// call fails.
        /// </summary>
        [OperationContract] string GetAllMetarsExcludeInvalidChars();
        [OperationContract] string GetAllTafs();
        [OperationContract] string GetAllLtas();
        /// <summary>
        /// Returns text rather than a bool; this proxy passes it back unchanged and does not
        /// interpret it.
        /// </summary>
        [OperationContract] string ValidatePassword(string userName, string password);
        /// <summary>
        /// The counter comes back as a short, so it can carry no value above 32767.
        /// </summary>
        [OperationContract] short GetUniqueFspUploadNumberCounter(string accountName, string userName, string password);
        /// <summary>
        /// Takes no credentials; being void but not one-way, it still waits for the reply and
        /// throws on a fault.
        /// </summary>
        [OperationContract] void SaveUserInfo(string machineName, string windowsUserName, string operatingSystem);
        [OperationContract] bool SendEmailWithMachineAndAppName(string userName, string password, string toAddress, string returnAddress, string subject, string message, string machineName, string appName);
        /// <summary>
        /// The flight is identified by the FlightInfo fields, with STD as text; the int result is
        /// returned unchanged.
        /// </summary>
        [OperationContract] int UploadMainLog(string userName, string password, FlightInfo flightInfo, string mainLog);
        [OperationContract] bool UploadRecalcRoute(string userName, string password, FlightInfo flightInfo, string recalcRoute);
        /// <summary>
        /// Unlike the uploads, this call takes no user name or password, only the FlightInfo.
        /// </summary>
        [OperationContract] FlightStatus GetFlightStatus(FlightInfo flightInfo);
        /// <summary>
        /// The outcome comes back as an int Result with a ResultDescription, not as an exception;
        /// this proxy does not check it.
        /// </summary>
        [OperationContract] UploadFMSResult PPS8UploadFMS(string userName, string password, string uploadType, string flightName, string fmsText);
        [OperationContract] bool DeleteEtopsData(System.Guid flightGuid);
        /// <summary>
        /// One item per call; the position travels twice, as text in lat and lng and as numbers in
        /// latitude and longitude, and nothing here keeps the two in step.
        /// </summary>
        [OperationContract] bool SetEtopsData(int cbFlightlogId, System.Guid flightGuid, string itemType, string airport, string pointName, string etpName, string lat, string lng, string time, double latitude, double longitude, int distance, int minutes);
        /// <summary>
        /// Sixteen positional parameters, most of them strings: swapping two compiles without error
        /// and sends the values to the wrong fields.
        /// </summary>
        [OperationContract] bool UploadTrayLog(string account, string user, System.DateTime uploaded, string aircraft, string aircraftType, string tail, int mtow, string route, string departure, string destination, string aircraftInUse, string departureTime, string cycle, string appVersion, int counter, string uploadInfo);
        [OperationContract] RouteOptimizationUnit[] GetRouteOptimizationUnits();
        [OperationContract] RouteOptimizationStatusCode[] GetRouteOptimizationStatusCodes();
        [OperationContract] RouteOptimizationResultCode[] GetRouteOptimizationResultCodes();
        /// <summary>
        /// Returns the account's optimized routes in one reply; GetOptimizedRoute below fetches a
        /// single one by its int flight log id.
        /// </summary>
        [OperationContract] OptimizedRoute[] GetOptimizedRoutesList(string accountName, string userName, string password);
        [OperationContract] OptimizedRoute GetOptimizedRoute(string accountName, string userName, string password, int flightLogId);
        /// <summary>
        /// Takes a crew-briefing flight log id, whereas SetAutoMan of the legacy scheduled-flight
        /// service takes the id of an uploaded flight.
        /// </summary>
        [OperationContract] void SetCBAUTOMAN(int flightLogId, string autoMan);
        [OperationContract] string GetCBVersion(string accountName, string userName, string password);
    }

    /// <summary>
    /// Each method forwards to Channel unchanged. The client owns its channel, must be closed after
    /// use and, once faulted, replaced.
    /// </summary>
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
        public int UploadMainLog(string userName, string password, FlightInfo flightInfo, string mainLog) => Channel.UploadMainLog(userName, password, flightInfo, mainLog);
        public bool UploadRecalcRoute(string userName, string password, FlightInfo flightInfo, string recalcRoute) => Channel.UploadRecalcRoute(userName, password, flightInfo, recalcRoute);
        public FlightStatus GetFlightStatus(FlightInfo flightInfo) => Channel.GetFlightStatus(flightInfo);
        public UploadFMSResult PPS8UploadFMS(string userName, string password, string uploadType, string flightName, string fmsText) => Channel.PPS8UploadFMS(userName, password, uploadType, flightName, fmsText);
        public bool DeleteEtopsData(System.Guid flightGuid) => Channel.DeleteEtopsData(flightGuid);
        /// <summary>
        /// Arguments pass by position; lat, lng and time are strings beside the numeric latitude,
        /// longitude, distance and minutes.
        /// </summary>
        public bool SetEtopsData(int cbFlightlogId, System.Guid flightGuid, string itemType, string airport, string pointName, string etpName, string lat, string lng, string time, double latitude, double longitude, int distance, int minutes)
            => Channel.SetEtopsData(cbFlightlogId, flightGuid, itemType, airport, pointName, etpName, lat, lng, time, latitude, longitude, distance, minutes);
        public bool UploadTrayLog(string account, string user, System.DateTime uploaded, string aircraft, string aircraftType, string tail, int mtow, string route, string departure, string destination, string aircraftInUse, string departureTime, string cycle, string appVersion, int counter, string uploadInfo)
            => Channel.UploadTrayLog(account, user, uploaded, aircraft, aircraftType, tail, mtow, route, departure, destination, aircraftInUse, departureTime, cycle, appVersion, counter, uploadInfo);
        public RouteOptimizationUnit[] GetRouteOptimizationUnits() => Channel.GetRouteOptimizationUnits();
        public RouteOptimizationStatusCode[] GetRouteOptimizationStatusCodes() => Channel.GetRouteOptimizationStatusCodes();
        public RouteOptimizationResultCode[] GetRouteOptimizationResultCodes() => Channel.GetRouteOptimizationResultCodes();
        public OptimizedRoute[] GetOptimizedRoutesList(string accountName, string userName, string password) => Channel.GetOptimizedRoutesList(accountName, userName, password);
        public OptimizedRoute GetOptimizedRoute(string accountName, string userName, string password, int flightLogId) => Channel.GetOptimizedRoute(accountName, userName, password, flightLogId);
        public void SetCBAUTOMAN(int flightLogId, string autoMan) => Channel.SetCBAUTOMAN(flightLogId, autoMan);
        /// <summary>
        /// Returns the version text as the service sends it.
        /// </summary>
        public string GetCBVersion(string accountName, string userName, string password) => Channel.GetCBVersion(accountName, userName, password);
    }
}
