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
        /// <summary>The optimized route of the user's crew-briefing flight, or null when it has none.</summary>
        PPSToCrewBriefingServiceReference.OptimizedRoute GetOptimizedRoute(ASInterfaces.UserInterfaces.IUser user, int crewBriefingId);
    }
}
