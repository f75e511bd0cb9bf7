/*
 * Root unitDefinitions element whose unit children repeat directly under the root, beside the
 * inherited timestamp and key.
 */
using System;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.UnitSchema
{
    [Serializable]
    [XmlRoot("unitDefinitions")]
    public class UnitDefinitionSet : DataSetBase
    {
        [XmlElement("unit")]
        public UnitDefinition[] UnitDefinitions { get; set; }
    }
}
