/*
 * Defines a unit by name and code, with a conversions wrapper of conversion elements, each naming
 * a target unit and rate.
 */
using System;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.UnitSchema
{
    [Serializable]
    public class UnitDefinition
    {
        [XmlAttribute("name")]
        public string Name { get; set; }

        [XmlAttribute("code")]
        public string Code { get; set; }

        [XmlArray("conversions")]
        [XmlArrayItem("conversion")]
        public UnitConversionValue[] Conversions { get; set; }
    }
}
