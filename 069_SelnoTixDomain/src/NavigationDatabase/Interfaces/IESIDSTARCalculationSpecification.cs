using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// How SID and STAR distances are taken into a flight's route calculation.
    /// </summary>
    public interface IESIDSTARCalculationSpecification
    {
        bool FullSIDSTARCalculation { get; set; }
        bool UseShortestSIDSTAR { get; set; }
        bool UseLongestSIDSTAR { get; set; }
        bool UseStaticSIDSTARDistance { get; set; }
        ASLength DefaultSIDDistance { get; set; }
        ASLength DefaultSTARDistance { get; set; }
        bool ForceUseNamedSid { get; set; }
        bool ForceUseNamedStar { get; set; }
        bool ShouldAddApproachEnrouteTransitionsToSTARList { get; set; }
        bool ShouldAlwaysConnectApproachesToStars { get; set; }
    }
}
