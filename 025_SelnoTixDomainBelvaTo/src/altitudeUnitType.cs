using System;
using System.CodeDom.Compiler;
using System.Xml.Serialization;

namespace SelnoTix.Domain.BelvaTo
{
    [Serializable]
    [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    public enum altitudeUnitType
    {
        [XmlEnumAttribute("ft/100")]
        ft100,
        [XmlEnumAttribute("ft/1000")]
        ft1000,
        ft,
        [XmlEnumAttribute("m/100")]
        m100,
        [XmlEnumAttribute("m/10")]
        m10,
        m,
    }
}
