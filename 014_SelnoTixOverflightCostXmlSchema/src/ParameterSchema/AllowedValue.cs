/*
 * One allowed value: the element's text becomes Value, and an isDefault attribute marks the
 * default choice.
 */
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.ParameterSchema
{
    [System.Serializable]
    public class AllowedValue
    {
        [XmlAttribute("isDefault")]
        public bool IsDefault { get; set; }
        [XmlText]
        public string Value { get; set; }
    }
}
