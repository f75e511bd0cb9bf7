using System;
using System.Xml;
using System.Xml.Serialization;

#pragma warning disable 1591

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Xml.Serialization.XmlType(AnonymousType=true, Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
public enum WindTempTypeAlt {
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("3000")]
    Item3000,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("6000")]
    Item6000,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("9000")]
    Item9000,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("12000")]
    Item12000,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("18000")]
    Item18000,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("24000")]
    Item24000,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("30000")]
    Item30000,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("34000")]
    Item34000,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("39000")]
    Item39000,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("45000")]
    Item45000,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("53000")]
    Item53000,
}
