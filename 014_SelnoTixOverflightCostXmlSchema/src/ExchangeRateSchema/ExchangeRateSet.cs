/*
 * Root exchangeRates element naming its source and baseSymbol, with exchangeRate elements repeated
 * directly under the root rather than inside a wrapper.
 */
using System;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.ExchangeRateSchema
{
    [Serializable]
    [XmlRoot("exchangeRates")]
    public class ExchangeRateSet : DataSetBase
    {
        [XmlAttribute("source")]
        public string Source { get; set; }

        [XmlAttribute("baseSymbol")]
        public string BaseSymbol { get; set; }

        [XmlElement("exchangeRate")]
        public ExchangeRate[] ExchangeRates { get; set; }
    }
}
