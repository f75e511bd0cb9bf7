/*
 * Pairs a targetCode with a conversionRate parsed as a double; it sits inside a unit's conversions
 * list.
 */
using System;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.UnitSchema
{
    [Serializable]
    public class UnitConversionValue
    {
        [XmlAttribute("targetCode")]
        public string TargetCode { get; set; }

        [XmlAttribute("conversionRate")]
        public double ConversionRate { get; set; }
    }
}
