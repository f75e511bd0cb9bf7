/*
 * Pairs a usage designation string with the suitability thresholds that apply to it.
 */
namespace SelnoTix.Configuration.Contracts.Airport.Suitability
{
    public class Aerodrome
    {
        public string UsageDesignation { get; set; }
        public SuitabilityData SuitabilityData { get; set; }
    }
}
