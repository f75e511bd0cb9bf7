using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    /// <summary>
    /// Wire name drops the EDTO prefix; members go on the wire by their names.
    /// </summary>
    [DataContract(Name = "ATCFlightRules")]
    public enum EDTOATCFlightRules
    {
        [EnumMember]
        IFR,
        [EnumMember]
        VFR,
        [EnumMember]
        IFR_THEN_VFR,
        [EnumMember]
        VFR_THEN_IFR,
        // The ICAO letters of item 8 that RouteTester uses; not [EnumMember]s, so the wire keeps the names above.
        I = IFR,
        V = VFR,
        Y = IFR_THEN_VFR,
        Z = VFR_THEN_IFR,
        // The names ASFlight's validation uses; off the wire as well.
        Visual = VFR,
        IFRFirst = IFR_THEN_VFR,
        VFRFirst = VFR_THEN_IFR,
        IFRThenVFR = IFR_THEN_VFR,
        VFRThenIFR = VFR_THEN_IFR,
        YFlightsIFRfirst = IFR_THEN_VFR,
        ZFlightsVFRfirst = VFR_THEN_IFR,
        // The names ICAOFlightPlanningLite's ATC form uses, off the wire; its dispatch also maps special and defense VFR, which no ICAO
        // plan holds.
        IFRToVFR = IFR_THEN_VFR,
        VFRToIFR = VFR_THEN_IFR,
        SVFR = 4,
        DVFR = 5,
    }
}
