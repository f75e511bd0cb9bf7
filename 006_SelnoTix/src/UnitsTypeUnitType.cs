using System;
using System.Xml;
using System.Xml.Serialization;

#pragma warning disable 1591

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Xml.Serialization.XmlType(AnonymousType=true, Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
public enum UnitsTypeUnitType {
    
    /// <remarks/>
    Arm,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("Date/Time")]
    DateTime,
    
    /// <remarks/>
    Direction,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("Distance/Length")]
    DistanceLength,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("Elapsed Time")]
    ElapsedTime,
    
    /// <remarks/>
    [System.Xml.Serialization.XmlEnumAttribute("Elevation/Height")]
    ElevationHeight,
    
    /// <remarks/>
    Moment,
    
    /// <remarks/>
    Pressure,
    
    /// <remarks/>
    Speed,
    
    /// <remarks/>
    Temperature,
    
    /// <remarks/>
    Weight,
}
