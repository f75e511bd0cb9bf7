using System;

namespace SelnoTix.Utility.ASUnits.Composite
{
    /// <summary>
    /// The product or quotient of two units. Its base is the product or quotient of the two base
    /// units, so NM/hr converts to m/s by 1852/3600. All composites of the same two quantities share
    /// one BaseType and convert into each other.
    /// </summary>
    [Serializable]
    public class ASCompositeUnit<UnitType1, UnitType2> : ICompositeUnit
        where UnitType1 : IUnit
        where UnitType2 : IUnit
    {
        readonly UnitType1 r_Unit1;
        readonly UnitType2 r_Unit2;
        readonly UnitCompositionType r_CompositionType;
        string m_Abrevation;

        public ASCompositeUnit(UnitType1 unit1, UnitType2 unit2, UnitCompositionType compositionType)
        {
            r_Unit1 = unit1;
            r_Unit2 = unit2;
            r_CompositionType = compositionType;
        }

        public virtual double BaseRatio
        {
            get
            {
                if (r_CompositionType == UnitCompositionType.Multiplication) return r_Unit1.BaseRatio * r_Unit2.BaseRatio;
                return r_Unit1.BaseRatio / r_Unit2.BaseRatio;
            }
        }

        public string Abrevation
        {
            get
            {
                if (m_Abrevation != null) return m_Abrevation;
                return r_Unit1.Abrevation + (r_CompositionType == UnitCompositionType.Multiplication ? "*" : "/") + r_Unit2.Abrevation;
            }
        }

        public Type BaseType
        {
            get { return typeof(ASCompositeUnit<UnitType1, UnitType2>); }
        }

        public bool IsSimpleType
        {
            get { return false; }
        }

        public bool IsCompatible(IUnit unit)
        {
            return (unit is ICompositeUnit && unit.BaseType == BaseType) || unit is NoUnit.UnitLess;
        }

        public virtual IMeasurement CreateMeasurement(double measurementValue)
        {
            return new ASCompositeMeasurement<UnitType1, UnitType2>(measurementValue, this);
        }

        public IUnitSystem UnitSystem
        {
            get { return r_Unit1.UnitSystem; }
        }

        /// <summary>
        /// No unit type lists composites, so this is null.
        /// </summary>
        public IUnitType UnitType
        {
            get { return null; }
        }

        /// <summary>
        /// Shortens the name where both parts are the same unit: m*m becomes m², and m/m, whose
        /// ratio is 1, has no unit name. The ratio is left as it is.
        /// </summary>
        public void Reduce()
        {
            if (r_Unit1.GetType() != r_Unit2.GetType()) return;
            m_Abrevation = r_CompositionType == UnitCompositionType.Multiplication ? r_Unit1.Abrevation + "²" : "";
        }
    }


    /// <summary>
    /// The result of multiplying or dividing two measurements, held in their composite unit.
    /// </summary>
    [Serializable]
    public class ASCompositeMeasurement<UnitType1, UnitType2> : Measurement<ICompositeUnit>
        where UnitType1 : IUnit
        where UnitType2 : IUnit
    {
        static readonly double sr_Precision = Math.Pow(10, -6);

        public ASCompositeMeasurement(double value, ASCompositeUnit<UnitType1, UnitType2> unit)
            : base(value, unit)
        {
        }

        public override Type BaseUnit { get { return Unit.BaseType; } }

        public override double Precision { get { return sr_Precision; } }
    }
}
