/*
 * Models a rule as a recursive tree: each rule has a name, its own formula, optional subRules
 * holding further rules, and an optional calculation.
 */
using System;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.AuthoritySchema
{
    [Serializable]
    public class AuthorityRule
    {
        /// <summary>
        /// True only when Calculation, its Formula and its FormulaText are all present and the text
        /// is non-empty; the rule's own Formula is not checked.
        /// </summary>
        [XmlIgnore]
        public bool HasCalculation => !string.IsNullOrEmpty(Calculation?.Formula?.FormulaText);

        [XmlAttribute("name")]
        public string Name { get; set; }

        [XmlElement("formula")]
        public RuleFormula Formula { get; set; }

        /// <summary>
        /// Nested rules reuse the rule element name, so the tree can be any depth.
        /// </summary>
        [XmlArray("subRules")]
        [XmlArrayItem("rule")]
        public AuthorityRule[] SubRules { get; set; }

        [XmlElement("calculation")]
        public AuthorityCalculation Calculation { get; set; }
    }
}
