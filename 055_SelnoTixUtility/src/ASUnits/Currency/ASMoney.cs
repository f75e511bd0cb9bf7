using System;

namespace SelnoTix.Utility.ASUnits.Currency
{
    /// <summary>
    /// An amount of money with Dollar as its base unit. Results of the operators are held in
    /// dollars.
    /// </summary>
    [Serializable()]
    public class ASMoney : Measurement<ICurrencyUnit>
    {
        static readonly double sr_Precision = Math.Pow(10, -6);

        static ASMoney()
        {
            Measurement.registerUnit(new Dollar().Abrevation, typeof(ASMoney), typeof(Dollar));
            Measurement.registerUnit(new Euro().Abrevation, typeof(ASMoney), typeof(Euro));
        }

        public ASMoney()
            : base(0)
        {
        }

        private ASMoney(double value)
            : base(value)
        {
        }

        public ASMoney(double value, ICurrencyUnit unit)
            : base(value, unit)
        {
        }

        public static ASMoney Create<T>(double value) where T : ICurrencyUnit, new()
        {
            return new ASMoney(value, new T());
        }

        public static ASMoney Create(ICurrencyUnit unit, double value)
        {
            return new ASMoney(value, unit);
        }

        /// <summary>
        /// A null operand counts as zero, so the other operand is returned as it is.
        /// </summary>
        public static ASMoney operator +(ASMoney m1, ASMoney m2)
        {
            if ((object)m1 == null) return (object)m2 == null ? new ASMoney() : m2;
            if ((object)m2 == null) return m1;
            return new ASMoney(m1.toBase() + m2.toBase());
        }

        public static ASMoney operator *(ASMoney m1, double scalar)
        {
            return new ASMoney(m1.toBase() * scalar);
        }

        public static ASMoney operator /(ASMoney m1, double scalar)
        {
            return new ASMoney(m1.toBase() / scalar);
        }

        public override Type BaseUnit { get { return typeof(Dollar); } }

        public override double Precision { get { return sr_Precision; } }
    }
}
