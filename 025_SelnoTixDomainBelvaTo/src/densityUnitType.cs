using System;
using System.CodeDom.Compiler;
using System.Xml.Serialization;

namespace SelnoTix.Domain.BelvaTo
{
    [Serializable]
    [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    public enum densityUnitType
    {
        [XmlEnumAttribute("g/cm3")]
        gcm3,
        [XmlEnumAttribute("lb/l")]
        lbl,
        [XmlEnumAttribute("lb/ug")]
        lbug,
        [XmlEnumAttribute("lb/m3")]
        lbm3,
        [XmlEnumAttribute("lb/ig")]
        lbig,
        [XmlEnumAttribute("kg/l")]
        kgl,
        [XmlEnumAttribute("kg/m3")]
        kgm3,
        [XmlEnumAttribute("kg/ig")]
        kgig,
        [XmlEnumAttribute("kg/ug")]
        kgug,
    }
}
