using System;
using System.Xml;
using System.Xml.Serialization;

#pragma warning disable 1591

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Xml.Serialization.XmlType(AnonymousType=true, Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
public enum AllaNorECalcInType {
    
    /// <remarks/>
    OD,
    
    /// <remarks/>
    TA,
    
    /// <remarks/>
    L1,
    
    /// <remarks/>
    L2,
    
    /// <remarks/>
    OR,
    
    /// <remarks/>
    RA,
}
