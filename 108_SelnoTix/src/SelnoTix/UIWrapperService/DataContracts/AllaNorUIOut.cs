using System.Xml.Serialization;
using SelnoTix.AlneRen;

namespace SelnoTix.UIWrapperService.DataContracts
{
    /// <summary>
    /// Reply of the GarneRix UI (ValneMex AdInterface.Execute) to an AllaNorUIIn request: the
    /// takeoff result and the landing results per airport, or the error and return code (1
    /// cancelled, 2 timed out).
    /// </summary>
    [XmlRoot(Namespace = "https://fpcws.garnerix.aero/Schemas/AllaNor", IsNullable = false)]
    [XmlType(AnonymousType = true, Namespace = "https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class AllaNorUIOut
    {
        public string ReturnCode { get; set; }

        public string ErrorMsg { get; set; }

        public TakeoffResponseType Takeoff { get; set; }

        public AllaNorUIOutLanding Landing { get; set; }
    }

    [XmlType(AnonymousType = true, Namespace = "https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class AllaNorUIOutLanding
    {
        [XmlArrayItem("ApCode", IsNullable = false)]
        public ApTypeResponseType[] ApCodes { get; set; }
    }
}
