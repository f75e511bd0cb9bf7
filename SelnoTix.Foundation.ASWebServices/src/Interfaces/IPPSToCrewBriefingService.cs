using System;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IPPSToCrewBriefingServiceFactory
    {
        IPPSToCrewBriefingService GetPPSToCrewBriefingService();
    }

    public interface IPPSToCrewBriefingService : IDisposable
    {
        string GetAllMetarsExcludeInvalidChars();
        string GetAllTafs();
        string GetAllLtas();

        /// <summary>The user's crew-briefing account name, or an empty text when name or password is wrong.</summary>
        string ValidatePassword(string userName, string password);

        /// <summary>The next number of the account's FMS uploads.</summary>
        short GetUniqueFspUploadNumberCounter(ASInterfaces.UserInterfaces.IUser user);

        /// <summary>Sends this machine's name, its Windows user and operating system to the back end.</summary>
        void SaveUserInfo();

        bool SendEmailWithMachineAndAppName(string userName, string password, string toAddress, string returnAddress, string subject, string message, string machineName, string appName);

        /// <summary>Uploads a computed flight's main log; the crew-briefing flight log id.</summary>
        int UploadMainLog(string userName, string password, PPSToCrewBriefingServiceReference.FlightInfo flightInfo, string mainLog);
        bool UploadRecalcRoute(string userName, string password, PPSToCrewBriefingServiceReference.FlightInfo flightInfo, string recalcRoute);
        PPSToCrewBriefingServiceReference.FlightStatus GetFlightStatus(PPSToCrewBriefingServiceReference.FlightInfo flightInfo);
        PPSToCrewBriefingServiceReference.UploadFMSResult PPS8UploadFMS(string userName, string password, string uploadType, string flightName, string fmsText);
        bool DeleteEtopsData(Guid flightGuid);
        bool SetEtopsData(int cbFlightlogId, Guid flightGuid, string itemType, string airport, string pointName, string etpName, string lat, string lng, string time, double latitude, double longitude, int distance, int minutes);
        bool UploadTrayLog(string account, string user, DateTime uploaded, string aircraft, string aircraftType, string tail, int mtow, string route, string departure, string destination, string aircraftInUse, string departureTime, string cycle, string appVersion, int counter, string uploadInfo);
        PPSToCrewBriefingServiceReference.RouteOptimizationUnit[] GetRouteOptimizationUnits();
        PPSToCrewBriefingServiceReference.RouteOptimizationStatusCode[] GetRouteOptimizationStatusCodes();
        PPSToCrewBriefingServiceReference.RouteOptimizationResultCode[] GetRouteOptimizationResultCodes();

        /// <summary>The optimized routes of the user's account, one per uploaded flight (flight log) that was optimized.</summary>
        PPSToCrewBriefingServiceReference.OptimizedRoute[] GetOptimizedRoutesList(ASInterfaces.UserInterfaces.IUser user);

        /// <summary>The optimized route of the account's flight log, or null.</summary>
        PPSToCrewBriefingServiceReference.OptimizedRoute GetOptimizedRoute(ASInterfaces.UserInterfaces.IUser user, int flightLogId);

        /// <summary>Sets the automatic/manual dispatch flag ("AUTO", "MAN", ...) of an uploaded flight.</summary>
        void SetCBAUTOMAN(int flightLogId, string autoMan);

        /// <summary>The crew-briefing server's version ("major.minor.build") as the user's account sees it.</summary>
        string GetCBVersion(ASInterfaces.UserInterfaces.IUser user);
    }
}
