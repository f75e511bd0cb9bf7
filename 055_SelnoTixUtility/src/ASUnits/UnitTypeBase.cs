/*
 * Ordered unit list behind each unit type: subclasses register units in their constructors, a
 * preferred one goes to the front, and the front unit is the default.
 */
namespace SelnoTix.Utility.ASUnits
{
    using System.Collections.Generic;
    using System;
    using System.Linq;


    public abstract class UnitTypeBase : IUnitType
    {

        private LinkedList<IUnit> m_Units;


        public UnitTypeBase()
        {
            m_Units = new LinkedList<IUnit>();
        }

        protected void RegisterUnit(IUnit unit, bool IsPrefered = false)
        {
            // Duplicates are detected by runtime type, so two instances of one unit class cannot
            // both be registered.
            if (m_Units.Where((u) => u.GetType() == unit.GetType()).Count() > 0) throw new InvalidOperationException("Unit already registered");

            if (IsPrefered) m_Units.AddFirst(unit);
            else m_Units.AddLast(unit);
        }

        public abstract IUnitSystem UnitSystem { get; }
        public abstract bool IsSimpleType { get; }


        public System.Collections.Generic.IEnumerable<IUnit> GetUnits()
        {
            return m_Units;
        }

        public IUnit GetDefaultUnit()
        {
            // Throws NullReferenceException if no unit was registered, since First is then null.
            return m_Units.First.Value;
        }
    }
}
