/*
 * Root parameterConfiguration element with two wrapped lists, parameterDefinitions and
 * formulaParameters, both using parameter as the item name, so the wrapper decides which type each
 * item becomes.
 */
using System;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.ParameterSchema
{
    [System.Serializable]
    [XmlRoot("parameterConfiguration")]
    public class ParameterConfiguration : DataSetBase
    {
        [XmlArray("parameterDefinitions")]
        [XmlArrayItem("parameter")]
        public ParameterDefinition[] ParameterDefinitions { get; set; }

        [XmlArray("formulaParameters")]
        [XmlArrayItem("parameter")]
        public FormulaParameter[] FormulaParameters { get; set; }
    }
}
