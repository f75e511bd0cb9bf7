using System;
using System.Xml;
using System.Xml.Serialization;

#pragma warning disable 1591

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Xml.Serialization.XmlType(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor", IncludeInSchema=false)]
public enum ItemsChoiceType {
    
    /// <remarks/>
    DepressStatus,
    
    /// <remarks/>
    ECalcType,
    
    /// <remarks/>
    EnroutePlans,
    
    /// <remarks/>
    ErrorMsg,
    
    /// <remarks/>
    METW,
    
    /// <remarks/>
    MethodEngineInop,
    
    /// <remarks/>
    SolutionID,
    
    /// <remarks/>
    SwitchMsgs,
    
    /// <remarks/>
    Units,
}
