/*
 * One exchangeRate element pairing a symbol string with a rate attribute parsed as a double.
 */
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.ExchangeRateSchema
{
    public class ExchangeRate
    {
        [XmlAttribute("symbol")]
        public string Symbol { get; set; }
        [XmlAttribute("rate")]
        public double Rate { get; set; }
    }
}
