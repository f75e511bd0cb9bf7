using System;
using System.CodeDom.Compiler;
using System.Xml.Serialization;

namespace SelnoTix.Domain.BelvaTo
{
    public struct DirectionTypeData
    {
        public Nullable<float> Value;
        public directionUnitType Unit;
        public DirectionTypeValueType Type;
        public Nullable<float> CorrectedValue;
        public directionUnitType CorrectedUnit;
        public DirectionTypeValueType CorrectedType;
        public string CorrectedSource;
    }

    [Serializable]
    [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    public enum DirectionTypeValueType
    {
        magnetic,
        @true,
    }
}
