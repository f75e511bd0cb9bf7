using System;
using System.Xml;
using System.Xml.Serialization;

#pragma warning disable 1591

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Xml.Serialization.XmlType(AnonymousType=true, Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
public enum ApTypeUIRequestTypeMode {
    
    /// <remarks/>
    Dest,
    
    /// <remarks/>
    TakeAlt,
    
    /// <remarks/>
    LandAlt1,
    
    /// <remarks/>
    LandAlt2,
    
    /// <remarks/>
    RefileDest,
    
    /// <remarks/>
    RefileAlt1,
    
    /// <remarks/>
    RefileAlt2,
}
