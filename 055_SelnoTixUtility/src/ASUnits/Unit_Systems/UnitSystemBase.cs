/*
 * Common shape of a unit system: a name plus one unit type per quantity, where a system lacking a
 * quantity returns null, as the SI and hybrid systems do.
 */
namespace SelnoTix.Utility.ASUnits.Unit_Systems
{
    using System;


    [Serializable]
    public abstract class UnitSystemBase : IUnitSystem
    {
        public abstract string Name { get; }
        public abstract IUnitType LengthUnitType { get; }
        public abstract IUnitType MassUnitType { get; }
        public abstract IUnitType PressureUnitType { get; }
        public abstract IUnitType TimeUnitType { get; }
        public abstract IUnitType SpeedUnitType { get; }
    }
}
