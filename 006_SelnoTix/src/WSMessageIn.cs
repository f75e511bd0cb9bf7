using System;
using System.Xml.Serialization;
using System.ComponentModel;
using SelnoTix.AlneRen;

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace = "https://perfws.vendor.example/Schemas/AllaNor")]
public class ApTypeRequestType
{

    private UnitsTypeUnit[] unitsField;

    private string apCodeField;

    private string eDAField;

    private string eTAField;

    private float userWeightField;

    private bool userWeightFieldSpecified;

    private string runwayField;

    private float oATField;

    private bool oATFieldSpecified;

    private float windDirField;

    private bool windDirFieldSpecified;

    private float windSpeedField;

    private bool windSpeedFieldSpecified;

    private string qNHField;

    private ApTypeRequestTypeMode modeField;

    [System.Xml.Serialization.XmlArrayItemAttribute("Unit", IsNullable = false)]
    public UnitsTypeUnit[] Units
    {
        get
        {
            return this.unitsField;
        }
        set
        {
            this.unitsField = value;
        }
    }

    public string ApCode
    {
        get
        {
            return this.apCodeField;
        }
        set
        {
            this.apCodeField = value;
        }
    }

    public string EDA
    {
        get
        {
            return this.eDAField;
        }
        set
        {
            this.eDAField = value;
        }
    }

    public string ETA
    {
        get
        {
            return this.eTAField;
        }
        set
        {
            this.eTAField = value;
        }
    }

    public float UserWeight
    {
        get
        {
            return this.userWeightField;
        }
        set
        {
            this.userWeightField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool UserWeightSpecified
    {
        get
        {
            return this.userWeightFieldSpecified;
        }
        set
        {
            this.userWeightFieldSpecified = value;
        }
    }

    public string Runway
    {
        get
        {
            return this.runwayField;
        }
        set
        {
            this.runwayField = value;
        }
    }

    public float OAT
    {
        get
        {
            return this.oATField;
        }
        set
        {
            this.oATField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool OATSpecified
    {
        get
        {
            return this.oATFieldSpecified;
        }
        set
        {
            this.oATFieldSpecified = value;
        }
    }

    public float WindDir
    {
        get
        {
            return this.windDirField;
        }
        set
        {
            this.windDirField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindDirSpecified
    {
        get
        {
            return this.windDirFieldSpecified;
        }
        set
        {
            this.windDirFieldSpecified = value;
        }
    }

    public float WindSpeed
    {
        get
        {
            return this.windSpeedField;
        }
        set
        {
            this.windSpeedField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindSpeedSpecified
    {
        get
        {
            return this.windSpeedFieldSpecified;
        }
        set
        {
            this.windSpeedFieldSpecified = value;
        }
    }

    public string QNH
    {
        get
        {
            return this.qNHField;
        }
        set
        {
            this.qNHField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute()]
    public ApTypeRequestTypeMode mode
    {
        get
        {
            return this.modeField;
        }
        set
        {
            this.modeField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace = "https://perfws.vendor.example/Schemas/AllaNor")]
public class TakeoffRequestType
{

    private UnitsTypeUnit[] unitsField;

    private string eDDField;

    private string eTDField;

    private float userWeightField;

    private bool userWeightFieldSpecified;

    private string runwayField;

    private float oATField;

    private bool oATFieldSpecified;

    private float windDirField;

    private bool windDirFieldSpecified;

    private float windSpeedField;

    private bool windSpeedFieldSpecified;

    private string qNHField;

    [System.Xml.Serialization.XmlArrayItemAttribute("Unit", IsNullable = false)]
    public UnitsTypeUnit[] Units
    {
        get
        {
            return this.unitsField;
        }
        set
        {
            this.unitsField = value;
        }
    }

    public string EDD
    {
        get
        {
            return this.eDDField;
        }
        set
        {
            this.eDDField = value;
        }
    }

    public string ETD
    {
        get
        {
            return this.eTDField;
        }
        set
        {
            this.eTDField = value;
        }
    }

    public float UserWeight
    {
        get
        {
            return this.userWeightField;
        }
        set
        {
            this.userWeightField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool UserWeightSpecified
    {
        get
        {
            return this.userWeightFieldSpecified;
        }
        set
        {
            this.userWeightFieldSpecified = value;
        }
    }

    public string Runway
    {
        get
        {
            return this.runwayField;
        }
        set
        {
            this.runwayField = value;
        }
    }

    public float OAT
    {
        get
        {
            return this.oATField;
        }
        set
        {
            this.oATField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool OATSpecified
    {
        get
        {
            return this.oATFieldSpecified;
        }
        set
        {
            this.oATFieldSpecified = value;
        }
    }

    public float WindDir
    {
        get
        {
            return this.windDirField;
        }
        set
        {
            this.windDirField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindDirSpecified
    {
        get
        {
            return this.windDirFieldSpecified;
        }
        set
        {
            this.windDirFieldSpecified = value;
        }
    }

    public float WindSpeed
    {
        get
        {
            return this.windSpeedField;
        }
        set
        {
            this.windSpeedField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindSpeedSpecified
    {
        get
        {
            return this.windSpeedFieldSpecified;
        }
        set
        {
            this.windSpeedFieldSpecified = value;
        }
    }

    public string QNH
    {
        get
        {
            return this.qNHField;
        }
        set
        {
            this.qNHField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace = "https://perfws.vendor.example/Schemas/AllaNor")]
public class ApTypeUIRequestType
{

    private UnitsTypeUnit[] unitsField;

    private string apCodeField;

    private string eDAField;

    private string eTAField;

    private float userWeightField;

    private bool userWeightFieldSpecified;

    private string runwayField;

    private float oatLastReportField;

    private bool oatLastReportFieldSpecified;

    private float oatForecastField;

    private bool oatForecastFieldSpecified;

    private float oatSetField;

    private bool oatSetFieldSpecified;

    private float windDirLastReportField;

    private bool windDirLastReportFieldSpecified;

    private float windSpeedLastReportField;

    private bool windSpeedLastReportFieldSpecified;

    private float windDirForecastField;

    private bool windDirForecastFieldSpecified;

    private float windSpeedForecastField;

    private bool windSpeedForecastFieldSpecified;

    private float windGustForecastField;

    private bool windGustForecastFieldSpecified;

    private float windDirSetField;

    private bool windDirSetFieldSpecified;

    private float windSpeedSetField;

    private bool windSpeedSetFieldSpecified;

    private float windGustSetField;

    private bool windGustSetFieldSpecified;

    private string qNHLastReportField;

    private string qNHForecastField;

    private string qNHSetField;

    private string mETARsField;

    private string tAFsField;

    private string nOTAMsField;

    private ApTypeUIRequestTypeMode modeField;

    [System.Xml.Serialization.XmlArrayItemAttribute("Unit", IsNullable = false)]
    public UnitsTypeUnit[] Units
    {
        get
        {
            return this.unitsField;
        }
        set
        {
            this.unitsField = value;
        }
    }

    public string ApCode
    {
        get
        {
            return this.apCodeField;
        }
        set
        {
            this.apCodeField = value;
        }
    }

    public string EDA
    {
        get
        {
            return this.eDAField;
        }
        set
        {
            this.eDAField = value;
        }
    }

    public string ETA
    {
        get
        {
            return this.eTAField;
        }
        set
        {
            this.eTAField = value;
        }
    }

    public float UserWeight
    {
        get
        {
            return this.userWeightField;
        }
        set
        {
            this.userWeightField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool UserWeightSpecified
    {
        get
        {
            return this.userWeightFieldSpecified;
        }
        set
        {
            this.userWeightFieldSpecified = value;
        }
    }

    public string Runway
    {
        get
        {
            return this.runwayField;
        }
        set
        {
            this.runwayField = value;
        }
    }

    public float OatLastReport
    {
        get
        {
            return this.oatLastReportField;
        }
        set
        {
            this.oatLastReportField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool OatLastReportSpecified
    {
        get
        {
            return this.oatLastReportFieldSpecified;
        }
        set
        {
            this.oatLastReportFieldSpecified = value;
        }
    }

    public float OatForecast
    {
        get
        {
            return this.oatForecastField;
        }
        set
        {
            this.oatForecastField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool OatForecastSpecified
    {
        get
        {
            return this.oatForecastFieldSpecified;
        }
        set
        {
            this.oatForecastFieldSpecified = value;
        }
    }

    public float OatSet
    {
        get
        {
            return this.oatSetField;
        }
        set
        {
            this.oatSetField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool OatSetSpecified
    {
        get
        {
            return this.oatSetFieldSpecified;
        }
        set
        {
            this.oatSetFieldSpecified = value;
        }
    }

    public float WindDirLastReport
    {
        get
        {
            return this.windDirLastReportField;
        }
        set
        {
            this.windDirLastReportField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindDirLastReportSpecified
    {
        get
        {
            return this.windDirLastReportFieldSpecified;
        }
        set
        {
            this.windDirLastReportFieldSpecified = value;
        }
    }

    public float WindSpeedLastReport
    {
        get
        {
            return this.windSpeedLastReportField;
        }
        set
        {
            this.windSpeedLastReportField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindSpeedLastReportSpecified
    {
        get
        {
            return this.windSpeedLastReportFieldSpecified;
        }
        set
        {
            this.windSpeedLastReportFieldSpecified = value;
        }
    }

    public float WindDirForecast
    {
        get
        {
            return this.windDirForecastField;
        }
        set
        {
            this.windDirForecastField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindDirForecastSpecified
    {
        get
        {
            return this.windDirForecastFieldSpecified;
        }
        set
        {
            this.windDirForecastFieldSpecified = value;
        }
    }

    public float WindSpeedForecast
    {
        get
        {
            return this.windSpeedForecastField;
        }
        set
        {
            this.windSpeedForecastField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindSpeedForecastSpecified
    {
        get
        {
            return this.windSpeedForecastFieldSpecified;
        }
        set
        {
            this.windSpeedForecastFieldSpecified = value;
        }
    }

    public float WindGustForecast
    {
        get
        {
            return this.windGustForecastField;
        }
        set
        {
            this.windGustForecastField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindGustForecastSpecified
    {
        get
        {
            return this.windGustForecastFieldSpecified;
        }
        set
        {
            this.windGustForecastFieldSpecified = value;
        }
    }

    public float WindDirSet
    {
        get
        {
            return this.windDirSetField;
        }
        set
        {
            this.windDirSetField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindDirSetSpecified
    {
        get
        {
            return this.windDirSetFieldSpecified;
        }
        set
        {
            this.windDirSetFieldSpecified = value;
        }
    }

    public float WindSpeedSet
    {
        get
        {
            return this.windSpeedSetField;
        }
        set
        {
            this.windSpeedSetField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindSpeedSetSpecified
    {
        get
        {
            return this.windSpeedSetFieldSpecified;
        }
        set
        {
            this.windSpeedSetFieldSpecified = value;
        }
    }

    public float WindGustSet
    {
        get
        {
            return this.windGustSetField;
        }
        set
        {
            this.windGustSetField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindGustSetSpecified
    {
        get
        {
            return this.windGustSetFieldSpecified;
        }
        set
        {
            this.windGustSetFieldSpecified = value;
        }
    }

    public string QNHLastReport
    {
        get
        {
            return this.qNHLastReportField;
        }
        set
        {
            this.qNHLastReportField = value;
        }
    }

    public string QNHForecast
    {
        get
        {
            return this.qNHForecastField;
        }
        set
        {
            this.qNHForecastField = value;
        }
    }

    public string QNHSet
    {
        get
        {
            return this.qNHSetField;
        }
        set
        {
            this.qNHSetField = value;
        }
    }

    public string METARs
    {
        get
        {
            return this.mETARsField;
        }
        set
        {
            this.mETARsField = value;
        }
    }

    public string TAFs
    {
        get
        {
            return this.tAFsField;
        }
        set
        {
            this.tAFsField = value;
        }
    }

    public string NOTAMs
    {
        get
        {
            return this.nOTAMsField;
        }
        set
        {
            this.nOTAMsField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute()]
    public ApTypeUIRequestTypeMode mode
    {
        get
        {
            return this.modeField;
        }
        set
        {
            this.modeField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace = "https://perfws.vendor.example/Schemas/AllaNor")]
public class DefaultOverridesType
{

    private DefaultOverridesTypeECalcType eCalcTypeField;

    private bool eCalcTypeFieldSpecified;

    private DefaultOverridesTypeECalcMethodEngineInop eCalcMethodEngineInopField;

    private bool eCalcMethodEngineInopFieldSpecified;

    private bool eCalcDepressMandatoryField;

    private bool eCalcDepressMandatoryFieldSpecified;

    private string eCalcMaxAltDistEngineInopField;

    private string eCalcMaxAltDistDepressField;

    public DefaultOverridesTypeECalcType ECalcType
    {
        get
        {
            return this.eCalcTypeField;
        }
        set
        {
            this.eCalcTypeField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool ECalcTypeSpecified
    {
        get
        {
            return this.eCalcTypeFieldSpecified;
        }
        set
        {
            this.eCalcTypeFieldSpecified = value;
        }
    }

    public DefaultOverridesTypeECalcMethodEngineInop ECalcMethodEngineInop
    {
        get
        {
            return this.eCalcMethodEngineInopField;
        }
        set
        {
            this.eCalcMethodEngineInopField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool ECalcMethodEngineInopSpecified
    {
        get
        {
            return this.eCalcMethodEngineInopFieldSpecified;
        }
        set
        {
            this.eCalcMethodEngineInopFieldSpecified = value;
        }
    }

    public bool ECalcDepressMandatory
    {
        get
        {
            return this.eCalcDepressMandatoryField;
        }
        set
        {
            this.eCalcDepressMandatoryField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool ECalcDepressMandatorySpecified
    {
        get
        {
            return this.eCalcDepressMandatoryFieldSpecified;
        }
        set
        {
            this.eCalcDepressMandatoryFieldSpecified = value;
        }
    }

    [System.Xml.Serialization.XmlElementAttribute(DataType = "integer")]
    public string ECalcMaxAltDistEngineInop
    {
        get
        {
            return this.eCalcMaxAltDistEngineInopField;
        }
        set
        {
            this.eCalcMaxAltDistEngineInopField = value;
        }
    }

    [System.Xml.Serialization.XmlElementAttribute(DataType = "integer")]
    public string ECalcMaxAltDistDepress
    {
        get
        {
            return this.eCalcMaxAltDistDepressField;
        }
        set
        {
            this.eCalcMaxAltDistDepressField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(Namespace = "https://perfws.vendor.example/Schemas/AllaNor")]
public class TakeoffUIType
{

    private UnitsTypeUnit[] unitsField;

    private string eDDField;

    private string eTDField;

    private float userWeightField;

    private bool userWeightFieldSpecified;

    private string runwayField;

    private float oatLastReportField;

    private bool oatLastReportFieldSpecified;

    private float oatForecastField;

    private bool oatForecastFieldSpecified;

    private float oatSetField;

    private bool oatSetFieldSpecified;

    private float windDirLastReportField;

    private bool windDirLastReportFieldSpecified;

    private float windSpeedLastReportField;

    private bool windSpeedLastReportFieldSpecified;

    private float windDirForecastField;

    private bool windDirForecastFieldSpecified;

    private float windSpeedForecastField;

    private bool windSpeedForecastFieldSpecified;

    private float windGustForecastField;

    private bool windGustForecastFieldSpecified;

    private float windDirSetField;

    private bool windDirSetFieldSpecified;

    private float windSpeedSetField;

    private bool windSpeedSetFieldSpecified;

    private float windGustSetField;

    private bool windGustSetFieldSpecified;

    private string qNHLastReportField;

    private string qNHForecastField;

    private string qNHSetField;

    private string mETARsField;

    private string tAFsField;

    private string nOTAMsField;

    [System.Xml.Serialization.XmlArrayItemAttribute("Unit", IsNullable = false)]
    public UnitsTypeUnit[] Units
    {
        get
        {
            return this.unitsField;
        }
        set
        {
            this.unitsField = value;
        }
    }

    public string EDD
    {
        get
        {
            return this.eDDField;
        }
        set
        {
            this.eDDField = value;
        }
    }

    public string ETD
    {
        get
        {
            return this.eTDField;
        }
        set
        {
            this.eTDField = value;
        }
    }

    public float UserWeight
    {
        get
        {
            return this.userWeightField;
        }
        set
        {
            this.userWeightField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool UserWeightSpecified
    {
        get
        {
            return this.userWeightFieldSpecified;
        }
        set
        {
            this.userWeightFieldSpecified = value;
        }
    }

    public string Runway
    {
        get
        {
            return this.runwayField;
        }
        set
        {
            this.runwayField = value;
        }
    }

    public float OatLastReport
    {
        get
        {
            return this.oatLastReportField;
        }
        set
        {
            this.oatLastReportField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool OatLastReportSpecified
    {
        get
        {
            return this.oatLastReportFieldSpecified;
        }
        set
        {
            this.oatLastReportFieldSpecified = value;
        }
    }

    public float OatForecast
    {
        get
        {
            return this.oatForecastField;
        }
        set
        {
            this.oatForecastField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool OatForecastSpecified
    {
        get
        {
            return this.oatForecastFieldSpecified;
        }
        set
        {
            this.oatForecastFieldSpecified = value;
        }
    }

    public float OatSet
    {
        get
        {
            return this.oatSetField;
        }
        set
        {
            this.oatSetField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool OatSetSpecified
    {
        get
        {
            return this.oatSetFieldSpecified;
        }
        set
        {
            this.oatSetFieldSpecified = value;
        }
    }

    public float WindDirLastReport
    {
        get
        {
            return this.windDirLastReportField;
        }
        set
        {
            this.windDirLastReportField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindDirLastReportSpecified
    {
        get
        {
            return this.windDirLastReportFieldSpecified;
        }
        set
        {
            this.windDirLastReportFieldSpecified = value;
        }
    }

    public float WindSpeedLastReport
    {
        get
        {
            return this.windSpeedLastReportField;
        }
        set
        {
            this.windSpeedLastReportField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindSpeedLastReportSpecified
    {
        get
        {
            return this.windSpeedLastReportFieldSpecified;
        }
        set
        {
            this.windSpeedLastReportFieldSpecified = value;
        }
    }

    public float WindDirForecast
    {
        get
        {
            return this.windDirForecastField;
        }
        set
        {
            this.windDirForecastField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindDirForecastSpecified
    {
        get
        {
            return this.windDirForecastFieldSpecified;
        }
        set
        {
            this.windDirForecastFieldSpecified = value;
        }
    }

    public float WindSpeedForecast
    {
        get
        {
            return this.windSpeedForecastField;
        }
        set
        {
            this.windSpeedForecastField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindSpeedForecastSpecified
    {
        get
        {
            return this.windSpeedForecastFieldSpecified;
        }
        set
        {
            this.windSpeedForecastFieldSpecified = value;
        }
    }

    public float WindGustForecast
    {
        get
        {
            return this.windGustForecastField;
        }
        set
        {
            this.windGustForecastField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindGustForecastSpecified
    {
        get
        {
            return this.windGustForecastFieldSpecified;
        }
        set
        {
            this.windGustForecastFieldSpecified = value;
        }
    }

    public float WindDirSet
    {
        get
        {
            return this.windDirSetField;
        }
        set
        {
            this.windDirSetField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindDirSetSpecified
    {
        get
        {
            return this.windDirSetFieldSpecified;
        }
        set
        {
            this.windDirSetFieldSpecified = value;
        }
    }

    public float WindSpeedSet
    {
        get
        {
            return this.windSpeedSetField;
        }
        set
        {
            this.windSpeedSetField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindSpeedSetSpecified
    {
        get
        {
            return this.windSpeedSetFieldSpecified;
        }
        set
        {
            this.windSpeedSetFieldSpecified = value;
        }
    }

    public float WindGustSet
    {
        get
        {
            return this.windGustSetField;
        }
        set
        {
            this.windGustSetField = value;
        }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WindGustSetSpecified
    {
        get
        {
            return this.windGustSetFieldSpecified;
        }
        set
        {
            this.windGustSetFieldSpecified = value;
        }
    }

    public string QNHLastReport
    {
        get
        {
            return this.qNHLastReportField;
        }
        set
        {
            this.qNHLastReportField = value;
        }
    }

    public string QNHForecast
    {
        get
        {
            return this.qNHForecastField;
        }
        set
        {
            this.qNHForecastField = value;
        }
    }

    public string QNHSet
    {
        get
        {
            return this.qNHSetField;
        }
        set
        {
            this.qNHSetField = value;
        }
    }

    public string METARs
    {
        get
        {
            return this.mETARsField;
        }
        set
        {
            this.mETARsField = value;
        }
    }

    public string TAFs
    {
        get
        {
            return this.tAFsField;
        }
        set
        {
            this.tAFsField = value;
        }
    }

    public string NOTAMs
    {
        get
        {
            return this.nOTAMsField;
        }
        set
        {
            this.nOTAMsField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "https://perfws.vendor.example/Schemas/AllaNor")]
[System.Xml.Serialization.XmlRootAttribute(Namespace = "https://perfws.vendor.example/Schemas/AllaNor", IsNullable = false)]
public class AllaNorUIIn
{

    private string appCenterLeftField;

    private string appCenterTopField;

    private string airlineCodeField;

    private string systemField;

    private string usernameField;

    private string flightNumField;

    private string sDDField;

    private string sTDField;

    private string apCodeOriginField;

    private string apCodeDestField;

    private string aircraftIDField;

    private string aircraftTypeField;

    private string engineTypeField;

    private string[] mELsField;

    private string[] cDLsField;

    private TakeoffUIType takeoffUIField;

    private EnrouteParmsType enrouteUIField;

    private LandingUIType landingUIField;

    private string specVerField;

    private string productField;

    private string requestIDField;

    private string deskIPField;

    private System.DateTime dTSField;

    [System.Xml.Serialization.XmlElementAttribute(DataType = "integer")]
    public string AppCenterLeft
    {
        get
        {
            return this.appCenterLeftField;
        }
        set
        {
            this.appCenterLeftField = value;
        }
    }

    [System.Xml.Serialization.XmlElementAttribute(DataType = "integer")]
    public string AppCenterTop
    {
        get
        {
            return this.appCenterTopField;
        }
        set
        {
            this.appCenterTopField = value;
        }
    }

    public string AirlineCode
    {
        get
        {
            return this.airlineCodeField;
        }
        set
        {
            this.airlineCodeField = value;
        }
    }

    public string System
    {
        get
        {
            return this.systemField;
        }
        set
        {
            this.systemField = value;
        }
    }

    public string Username
    {
        get
        {
            return this.usernameField;
        }
        set
        {
            this.usernameField = value;
        }
    }

    public string FlightNum
    {
        get
        {
            return this.flightNumField;
        }
        set
        {
            this.flightNumField = value;
        }
    }

    public string SDD
    {
        get
        {
            return this.sDDField;
        }
        set
        {
            this.sDDField = value;
        }
    }

    public string STD
    {
        get
        {
            return this.sTDField;
        }
        set
        {
            this.sTDField = value;
        }
    }

    public string ApCodeOrigin
    {
        get
        {
            return this.apCodeOriginField;
        }
        set
        {
            this.apCodeOriginField = value;
        }
    }

    public string ApCodeDest
    {
        get
        {
            return this.apCodeDestField;
        }
        set
        {
            this.apCodeDestField = value;
        }
    }

    public string AircraftID
    {
        get
        {
            return this.aircraftIDField;
        }
        set
        {
            this.aircraftIDField = value;
        }
    }

    public string AircraftType
    {
        get
        {
            return this.aircraftTypeField;
        }
        set
        {
            this.aircraftTypeField = value;
        }
    }

    public string EngineType
    {
        get
        {
            return this.engineTypeField;
        }
        set
        {
            this.engineTypeField = value;
        }
    }

    [System.Xml.Serialization.XmlArrayItemAttribute("MEL", IsNullable = false)]
    public string[] MELs
    {
        get
        {
            return this.mELsField;
        }
        set
        {
            this.mELsField = value;
        }
    }

    [System.Xml.Serialization.XmlArrayItemAttribute("CDL", IsNullable = false)]
    public string[] CDLs
    {
        get
        {
            return this.cDLsField;
        }
        set
        {
            this.cDLsField = value;
        }
    }

    public TakeoffUIType TakeoffUI
    {
        get
        {
            return this.takeoffUIField;
        }
        set
        {
            this.takeoffUIField = value;
        }
    }

    public EnrouteParmsType EnrouteUI
    {
        get
        {
            return this.enrouteUIField;
        }
        set
        {
            this.enrouteUIField = value;
        }
    }

    public LandingUIType LandingUI
    {
        get
        {
            return this.landingUIField;
        }
        set
        {
            this.landingUIField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute(DataType = "positiveInteger")]
    public string SpecVer
    {
        get
        {
            return this.specVerField;
        }
        set
        {
            this.specVerField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute()]
    public string Product
    {
        get
        {
            return this.productField;
        }
        set
        {
            this.productField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute()]
    public string RequestID
    {
        get
        {
            return this.requestIDField;
        }
        set
        {
            this.requestIDField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute()]
    public string DeskIP
    {
        get
        {
            return this.deskIPField;
        }
        set
        {
            this.deskIPField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute()]
    public System.DateTime DTS
    {
        get
        {
            return this.dTSField;
        }
        set
        {
            this.dTSField = value;
        }
    }
}

[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "https://perfws.vendor.example/Schemas/AllaNor")]
[System.Xml.Serialization.XmlRootAttribute(Namespace = "https://perfws.vendor.example/Schemas/AllaNor", IsNullable = false)]
public class AllaNorCalcIn
{

    private AllaNorTCalcIn allaNorTCalcInField;

    private AllaNorLCalcIn allaNorLCalcInField;

    private string specVerField;

    private string productField;

    private string requestIDField;

    private string deskIPField;

    private System.DateTime dTSField;

    public AllaNorTCalcIn AllaNorTCalcIn
    {
        get
        {
            return this.allaNorTCalcInField;
        }
        set
        {
            this.allaNorTCalcInField = value;
        }
    }

    public AllaNorLCalcIn AllaNorLCalcIn
    {
        get
        {
            return this.allaNorLCalcInField;
        }
        set
        {
            this.allaNorLCalcInField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute(DataType = "positiveInteger")]
    public string SpecVer
    {
        get
        {
            return this.specVerField;
        }
        set
        {
            this.specVerField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute()]
    public string Product
    {
        get
        {
            return this.productField;
        }
        set
        {
            this.productField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute()]
    public string RequestID
    {
        get
        {
            return this.requestIDField;
        }
        set
        {
            this.requestIDField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute()]
    public string DeskIP
    {
        get
        {
            return this.deskIPField;
        }
        set
        {
            this.deskIPField = value;
        }
    }

    [System.Xml.Serialization.XmlAttributeAttribute()]
    public System.DateTime DTS
    {
        get
        {
            return this.dTSField;
        }
        set
        {
            this.dTSField = value;
        }
    }
}
