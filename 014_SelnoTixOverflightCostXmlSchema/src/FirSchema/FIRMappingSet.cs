/*
 * Root firMapping element listing fir children directly, without a wrapper element.
 */
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.FirSchema
{
    [XmlRoot("firMapping")]
    public class FIRMappingSet : DataSetBase
    {
        [XmlElement("fir")]
        public FIREntry[] Entries { get; set; }
    }
}
