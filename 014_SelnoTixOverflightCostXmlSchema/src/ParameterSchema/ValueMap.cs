/*
 * A pair of from and to string attributes, each null when its attribute is absent.
 */
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.ParameterSchema
{
    [System.Serializable]
    public class ValueMap
    {
        [XmlAttribute("from")]
        public string From { get; set; }
        [XmlAttribute("to")]
        public string To { get; set; }
    }
}
