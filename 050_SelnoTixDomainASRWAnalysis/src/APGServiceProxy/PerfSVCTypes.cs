// The rest of the PerfSVC proxy's data types (see Reference.cs). The suite hands these between the
// service's calls and reads none of their members, so they carry none here; the service's other
// members are left out of the XML they take and give.
namespace SelnoTix.Domain.ASRWAnalysis.APGServiceProxy
{
    /// <summary>
    /// The mass and length units of a tail's performance data.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public enum tKiloPounds
    {
        Pounds,
        Kilograms,
        KilogramsFeet,
        KilogramsMeters,
    }

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class Airfield
    {
    }

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class EmergencyReturnInput
    {
    }

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class ReportData
    {
    }

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class CustTail
    {
    }

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class Job
    {
    }

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class PerfAircraft
    {
    }

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class PerfVersionTail
    {
    }

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class RDT
    {
    }

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class OfflineAircraft
    {
    }

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class AircraftEnginePair
    {
    }
}
