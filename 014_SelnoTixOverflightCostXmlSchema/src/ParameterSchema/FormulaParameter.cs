/*
 * Links a formula parameter code to a definitionCode and a unit, all string attributes; the unit
 * attribute is read into UnitCode.
 */
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.ParameterSchema
{
    [System.Serializable]
    public class FormulaParameter
    {
        [XmlAttribute("code")]
        public string Code { get; set; }
        [XmlAttribute("definitionCode")]
        public string DefinitionCode { get; set; }
        [XmlAttribute("unit")]
        public string UnitCode { get; set; }
    }
}
