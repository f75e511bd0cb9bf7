/*
 * Holds a temperature as a measurement whose arithmetic works through the base unit. Each operator
 * converts its operands with toBase and builds the result with the one-argument constructor. Only
 * the factory methods attach a caller-given unit. The static constructor sets the tolerance and
 * the abbreviation registration before any instance is created or static member is used.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Temperature
{
    /// <summary>
    /// Temperature with Kelvin as base. Only Kelvin is registered for parsing, and the tolerance is
    /// 1e-6.
    /// </summary>
    [Serializable]
    public class ASTemperature : Measurement<ITemperatureUnit>
    {
        static readonly double sr_Precision;

        public ASTemperature()
            :
            base( 0 )
        {
        }

        protected ASTemperature( double value )
            :
            base( value )
        {
        }

        protected ASTemperature( double value, ITemperatureUnit type )
            :
            base( value, type )
        {
        }


        /// <summary>
        /// T needs a public parameterless constructor, and each call builds a fresh unit object.
        /// For example, Create&lt;Kelvin&gt;(300) holds 300 in Kelvin.
        /// </summary>
        public static ASTemperature Create<T>( double value ) where T : ITemperatureUnit, new()
        {
            T unitType = new T();
            return new ASTemperature( value, unitType );
        }


        public static ASTemperature Create( ITemperatureUnit unit, double value )
        {
            return new ASTemperature( value, unit );
        }


        static ASTemperature()
        {
            sr_Precision = Math.Pow( 10, -6 );
            registerUnit( new Kelvin().Abrevation, typeof( ASTemperature ), typeof( Kelvin ) );
        }


        /// <summary>
        /// Results are in Kelvin. Both operands must be non-null.
        /// </summary>
        public static ASTemperature operator +( ASTemperature l1, ASTemperature l2 )
        {
            return new ASTemperature( l1.toBase() + l2.toBase() );
        }


        public static ASTemperature operator *( ASTemperature l1, double scalar )
        {
            // Scaling happens on the base value. A temperature worth 300 K in base terms, times 2,
            // gives a 600 K result whatever unit it was created in.
            return new ASTemperature( l1.toBase() * scalar );
        }


        public static ASTemperature operator /( ASTemperature l1, double scalar )
        {
            return new ASTemperature( l1.toBase() / scalar );
        }


        public static ASTemperature operator -( ASTemperature l1, ASTemperature l2 )
        {
            // No null check is made, so a null left or right operand throws when toBase is called
            // on it.
            return new ASTemperature( l1.toBase() - l2.toBase() );
        }


        public override Type BaseUnit { get { return typeof( Kelvin ); } }
        public override double Precision { get { return sr_Precision; } }
    }
}
