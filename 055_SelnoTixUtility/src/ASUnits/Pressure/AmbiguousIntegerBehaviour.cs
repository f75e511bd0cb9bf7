namespace SelnoTix.Utility.ASUnits.Pressure
{
    /// <summary>
    /// How ASFeetFlightLevel.TryParse reads a bare number, which may be feet or a flight level.
    /// </summary>
    public enum AmbiguousIntegerBehaviour
    {
        Fail,
        AsFeet,
        AsFlightLevel,
        Ambiguous
    }
}
