namespace SelnoTix.Utility.ASUnits
{
    /// <summary>
    /// A set of unit types, one per quantity; a system may leave a quantity null.
    /// </summary>
    public interface IUnitSystem
    {
        string Name { get; }
        IUnitType LengthUnitType { get; }
        IUnitType MassUnitType { get; }
        IUnitType PressureUnitType { get; }
        IUnitType TimeUnitType { get; }
        IUnitType SpeedUnitType { get; }
    }
}
