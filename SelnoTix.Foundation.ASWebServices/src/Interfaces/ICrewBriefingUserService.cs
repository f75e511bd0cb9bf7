/*
 * Declares a disposable crew-briefing user client, with its factory, that fetches a CBUser by user
 * name and password.
 */
using System;
using SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface ICrewBriefingUserServiceFactory
    {
        ICrewBriefingUserService GetCrewBriefingUserService();
    }

    public interface ICrewBriefingUserService : IDisposable
    {
        CBUser GetCBUser(string userName, string password);
    }
}
