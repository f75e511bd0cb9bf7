namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft
{
    /// <summary>
    /// Fuel type, with Jet as the zero value.
    /// </summary>
    public enum AircraftFuelType
    {
        Jet,
        AvgGas
    }

    /// <summary>
    /// Holding fuel rule family.
    /// </summary>
    public enum AircraftHoldingRules
    {
        Jet,
        Normal,
        VFR,
        Zero,
        FAA,
        NotSpecified = 5,
        // the rules FlightPlanning's fuel view picks a holding profile for
        CAPT_2900_24,
        NAVY_5600,
        PILATUS_PC12_15,
        NAVY_2100,
    }
}
