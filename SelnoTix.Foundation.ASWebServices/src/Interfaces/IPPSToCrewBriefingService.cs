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
    }
}
