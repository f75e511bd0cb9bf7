using System;

namespace SelnoTix.Utility.ASUnits
{
    /// <summary>
    /// A unit of one quantity. A value in this unit is the base-unit value times BaseRatio; BaseType
    /// names the base unit that all units of the quantity share.
    /// </summary>
    public interface IUnit
    {
        double BaseRatio { get; }
        string Abrevation { get; }
        Type BaseType { get; }
        bool IsSimpleType { get; }
        bool IsCompatible(IUnit unit);
        IMeasurement CreateMeasurement(double measurementValue);
        IUnitSystem UnitSystem { get; }
        IUnitType UnitType { get; }
    }
}
