/*
 * Defines a mutable option set, with get and set on every member, so a caller can fill one object
 * and pass it along; it holds runway identifiers, default SID and STAR distances as ASLength
 * values, and switches that pick the shortest, longest, named or static-distance procedure.
 */
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// Options that steer how SIDs, STARs and approaches are chosen and measured for a route.
    /// </summary>
    public interface IESIDSTARCalculationSpecification
    {
        bool FullSIDSTARCalculation { get; set; }
        bool UseShortestSIDSTAR { get; set; }
        bool UseLongestSIDSTAR { get; set; }
        bool UseStaticSIDSTARDistance { get; set; }
        ASLength DefaultSIDDistance { get; set; }
        ASLength DefaultSTARDistance { get; set; }
        string DepartureRunwayIdentifier { get; set; }
        string DestinationRunwayIdentifier { get; set; }
        bool ForceUseNamedSid { get; set; }
        bool ForceUseNamedStar { get; set; }
        bool ShouldUseMissedApproachForAlternateRoutes { get; set; }
        bool ShouldAddApproachEnrouteTransitionsToSTARList { get; set; }
        bool ShouldAlwaysConnectApproachesToStars { get; set; }
    }
}
