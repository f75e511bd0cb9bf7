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

        PPSToCrewBriefingServiceReference.RouteOptimizationUnit[] GetRouteOptimizationUnits();
        PPSToCrewBriefingServiceReference.RouteOptimizationStatusCode[] GetRouteOptimizationStatusCodes();
        PPSToCrewBriefingServiceReference.RouteOptimizationResultCode[] GetRouteOptimizationResultCodes();

        /// <summary>The optimized routes of the user's account, one per uploaded flight (flight log) that was optimized.</summary>
        PPSToCrewBriefingServiceReference.OptimizedRoute[] GetOptimizedRoutesList(ASInterfaces.UserInterfaces.IUser user);

        /// <summary>The optimized route of the account's flight log, or null.</summary>
        PPSToCrewBriefingServiceReference.OptimizedRoute GetOptimizedRoute(ASInterfaces.UserInterfaces.IUser user, int flightLogId);

        /// <summary>Sets the automatic/manual dispatch flag ("AUTO", "MAN", ...) of an uploaded flight.</summary>
        void SetCBAUTOMAN(int flightLogId, string autoMan);
    }
}
