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
    }
}
