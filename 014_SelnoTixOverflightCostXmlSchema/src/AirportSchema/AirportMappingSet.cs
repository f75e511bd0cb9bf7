/*
 * Root airportMapping element whose airport children sit directly under it with no wrapper, beside
 * the inherited timestamp and key.
 */
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.AirportSchema
{
    [XmlRoot("airportMapping")]
    public class AirportMappingSet : DataSetBase
    {
        [XmlElement("airport")]
        public AirportEntry[] Entries { get; set; }
    }
}
