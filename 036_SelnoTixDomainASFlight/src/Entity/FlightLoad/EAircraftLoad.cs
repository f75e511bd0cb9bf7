/*
 * Holds one load entry that pairs a load type with a mass; the mass is built once from a number
 * and a unit in the constructor, and both are exposed read-only.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using System;

namespace SelnoTix.Domain.ASFlight.Entity.FlightLoad
{
    public class EAircraftLoad : IEAircraftLoad
    {
        private ELoadTypes m_Type;
        private ASMass m_Value;

        public EAircraftLoad(ELoadTypes iType, double iValue, IMassUnit iUnit)
            : base()
        {
            m_Type = iType;
            // ASMass.Create combines the raw number with its unit, so Value carries its unit and
            // callers never see the bare double.
            m_Value = ASMass.Create(iValue, iUnit);
        }

        #region IEAircraftLoad Members

        public ELoadTypes Type
        {
            get { return m_Type; }
        }

        public ASMass Value
        {
            get { return m_Value; }
        }
        #endregion
    }
}
