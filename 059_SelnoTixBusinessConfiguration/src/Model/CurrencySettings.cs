/*
 * Holds a euro rate as text, defaulting to "1"; EuroRateDouble parses it with the current culture
 * on every read and yields 0 when parsing fails.
 */
namespace SelnoTix.Business.Configuration.Model
{
    public class CurrencySettings
    {
        public string EuroRate { get; set; } = "1";

        public double EuroRateDouble
        {
            get
            {
                _ = double.TryParse(EuroRate, out double convertedRate);
                return convertedRate;
            }
        }
    }
}
