namespace SelnoTix.Utility.ASUnits
{
    /// <summary>
    /// A value with its unit, as handed around without knowing the quantity.
    /// </summary>
    public interface IMeasurement
    {
        IUnit Unit { get; }
        double In(IUnit unit, int roundingDecimals = -1);
    }
}
