/*
 * Holds a formula's formulaText and originFormulaText as child elements, plus two wrapped name
 * lists, parameters and unknownParameters, stored as plain strings.
 */
using System;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.AuthoritySchema
{
    [Serializable]
    public class RuleFormula
    {
        [XmlElement("formulaText")]
        public string FormulaText { get; set; }

        [XmlElement("originFormulaText")]
        public string OriginFormulaText { get; set; }

        [XmlArray("parameters")]
        [XmlArrayItem("name")]
        public string[] Parameters { get; set; }

        /// <summary>
        /// Uses the same name item element as Parameters, so only the wrapper element decides which
        /// list an entry joins.
        /// </summary>
        [XmlArray("unknownParameters")]
        [XmlArrayItem("name")]
        public string[] UnknownParameters { get; set; }
    }
}
