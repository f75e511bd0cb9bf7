using System.Collections.Generic;

namespace SelnoTix.Utility.ASUnits
{
    /// <summary>
    /// The units offered for one quantity within a unit system.
    /// </summary>
    public interface IUnitType
    {
        IUnitSystem UnitSystem { get; }
        bool IsSimpleType { get; }
        IEnumerable<IUnit> GetUnits();
        IUnit GetDefaultUnit();
    }
}
