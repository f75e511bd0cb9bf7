using System;
using System.CodeDom.Compiler;
using System.Xml.Serialization;

namespace SelnoTix.Domain.BelvaTo
{

    [Serializable()]
    [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    public enum weightUnitType
    {
        kg,
        t,
        lb,
    }
}
