/*
 * Defines a one-operation service contract: callers pass an analysis request together with the
 * acting user and get back an analysis result.
 */
using SelnoTix.Domain.ASEnrouteTerrainAnalysis;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities;

namespace SelnoTix.EnrouteTerrainAnalysis.Service
{
    public interface IEnrouteTerrainAnalysisService
    {
        EnrouteTerrainAnalysisResult CalculateEnrouteTerrainAnalysis(EnrouteTerrainAnalysisRequest request, IUser user);
    }
}
