namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules
{
    /// <summary>
    /// Members are numbered from 0 in order (I=0, V=1, Y=2, Z=3); reordering changes stored or
    /// compared integer values.
    /// </summary>
    public enum FlightRulesType : int
    {
        I,
        V,
        Y,
        Z,
        IFR = I,
        VFR = V,
        IFRThenVFR = Y,
        VFRThenIFR = Z,
        // Special and defense VFR, which ICAOFlightPlanningLite's dispatch maps to the DTO's flight rules.
        SVFR = 4,
        DVFR = 5,
        // FlightPlanning's ATC info names.
        IFR_Then_VFR = Y,
        VFR_Then_IFR = Z,
        // FlightPlanning's flight data names.
        Ifr = I,
        Vfr = V,
        IfrThenVfr = Y,
        VfrThenIfr = Z
    }
}
