/*
 * Holds one airport element read by XmlSerializer: the icaoCode, iataCode and fir attributes as
 * strings, each left null when its attribute is absent.
 */
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.AirportSchema
{
    public class AirportEntry
    {
        [XmlAttribute("icaoCode")]
        public string IcaoCode { get; set; }

        [XmlAttribute("iataCode")]
        public string IataCode { get; set; }
        [XmlAttribute("fir")]
        public string Fir { get; set; }
    }
}
