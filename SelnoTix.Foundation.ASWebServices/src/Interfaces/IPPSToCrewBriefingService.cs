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
    }
}
