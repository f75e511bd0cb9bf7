/*
 * Holds two integer thresholds, caution and warning; nothing here enforces an order between them.
 */
namespace SelnoTix.Configuration.Contracts.Airport.Suitability
{
    public class SuitabilityMeasure
    {
        public int Caution { get; set; }
        public int Warning { get; set; }
    }
}
