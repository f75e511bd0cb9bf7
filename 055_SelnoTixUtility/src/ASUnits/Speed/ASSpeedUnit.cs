using System;
using SelnoTix.Utility.ASUnits.Composite;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Utility.ASUnits.Speed
{
    /// <summary>
    /// A speed unit: a length unit per time unit, e.g. NM per hour for knots. The base is metres per
    /// second, which the parameterless constructor gives.
    /// </summary>
    [Serializable]
    public class ASSpeedUnit : ASCompositeUnit<ILengthUnit, ITimeUnit>
    {
        public ASSpeedUnit()
            : this(new Meter(), new Second())
        {
        }

        public ASSpeedUnit(ILengthUnit lengthUnit, ITimeUnit timeUnit)
            : base(lengthUnit, timeUnit, UnitCompositionType.Division)
        {
        }

        public override IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASSpeed.Create(measurementValue, this);
        }
    }
}
