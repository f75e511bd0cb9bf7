/*
 * Defines a parameter by name and code, with an allowedValues list of value elements and a
 * datatype attribute read as a DataType.
 */
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.ParameterSchema
{
    [System.Serializable]
    public class ParameterDefinition
    {
        [XmlAttribute("name")]
        public string Name { get; set; }
        [XmlAttribute("code")]
        public string Code { get; set; }
        [XmlArray("allowedValues")]
        [XmlArrayItem("value")]
        public AllowedValue[] AllowedValues { get; set; }

        /// <summary>
        /// Text must match a DataType member name or deserialization throws; absent means Unknown.
        /// </summary>
        [XmlAttribute("datatype")]
        public DataType DataType { get; set; }
    }
}
