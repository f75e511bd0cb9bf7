/*
 * Carries a rule's charge inputs: currency, unitRate and fixedCharges attributes plus a formula
 * element, whose text AuthorityRule.HasCalculation checks.
 */
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.AuthoritySchema
{
    public class AuthorityCalculation
    {
        [XmlAttribute("currency")]
        public string Currency { get; set; }
        /// <summary>
        /// Parsed as a double; a missing attribute leaves 0, and non-numeric text makes
        /// deserialization throw.
        /// </summary>
        [XmlAttribute("unitRate")]
        public double UnitRate { get; set; }
        [XmlAttribute("fixedCharges")]
        public double FixedCharges { get; set; }
        [XmlElement("formula")]
        public RuleFormula Formula { get; set; }
    }
}
