/*
 * Declares one get-only boolean per licensed module, twenty-five in all, so checking a module is a
 * single property read. Adding a module means adding a property here and in every implementation.
 * The namespace is ASInterfaces.UserInterfaces, the one the settings interfaces import.
 */
namespace ASInterfaces.UserInterfaces
{
    /// <summary>
    /// ILicensedModules
    /// </summary>
    public interface ILicensedModules
    {
        bool ACUKWIK { get; }
        bool AMEXSY_SMS { get; }
        bool AMEXSY { get; }
        bool PriceCalc { get; }
        bool FBO { get; }
        bool ADS { get; }
        bool NOTAM { get; }
        bool Crewbriefing { get; }
        bool Overflight { get; }
        bool EROPSETOPS { get; }
        bool RECALC { get; }
        bool ScheduleFlightPlanning { get; }
        bool MissionManager { get; }
        bool RaimPrediction { get; }
        bool FlightAgenda { get; }
        bool CountryBorderIntersection { get; }
        bool APGRunwayAnalysis { get; }
        bool ICAOFlightPlanning { get; }
        bool RouteOptimization { get; }
        bool WSIFusionIntegration { get; }
        bool GarneRixRunwayAnalysis { get; }
        bool GarneRixDriftdown { get; }
        bool AutoDispatch { get; }
        bool RunwayToRunway { get; }
        bool RiskAssessment { get; }
    }
}
