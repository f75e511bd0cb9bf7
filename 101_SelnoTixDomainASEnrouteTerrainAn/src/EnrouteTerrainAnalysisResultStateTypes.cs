/*
 * Lists the states an enroute terrain analysis result can take.
 */
namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis
{
    public enum EnrouteTerrainAnalysisResultStateTypes
    {
        NotUsed = 0,
        Error = 1,
        Success = 2,
        Success_with_decreasing_TakeOffMassLimit = 3,
        old = 4,
        /// <summary>
        /// These aliases reuse earlier values, so NotRequired equals NotUsed and Failure equals
        /// Error.
        /// </summary>
        NotRequired = NotUsed,
        Failure = Error,
        DecreaseTakeOffMassLimit = Success_with_decreasing_TakeOffMassLimit,
    }
}
