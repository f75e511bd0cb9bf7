/*
 * Abstract base for flight levels stored as ASPressure values whose underlying value is 100 times
 * the level. Derived classes supply the altitude calculations. Level and BaseValue convert between
 * the level and the stored number, and ToString prints it as FL followed by the level.
 */
using System;
using SelnoTix.Utility.ASUnits;

using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Utility.ASUnits.Pressure
{
    [Serializable()]
    public abstract class ASFlightLevel : ASPressure
    {
        #region FlightLevel members (abstract)
        public abstract ASLength CalculateStandardAltitude();

        public abstract ASLength CalculateAltitude(Double pressure, Double temperature);
        #endregion

        #region construction, destruction
        protected ASFlightLevel(Int32 flightLevel)
            : base(flightLevel)
        { }
        #endregion

        #region FlightLevelsProperties
        /// <summary>
        /// Works in level units, not the stored number: setting 350.7 truncates to level 350 and
        /// stores 35000.
        /// </summary>
        public Double BaseValue
        {
            get
            { return this.Level; }

            set
            { this.Level = (Int32)value; }
        }

        public Int32 Level
        {
            // The stored value is divided by 100 and truncated, so 35099 reads as 350.
            get
            { return (int)((base.BaseValue / 100.0)); }

            set
            {
                // Negative levels are refused with an ArgumentException that names the value; zero
                // is allowed.
                if (value < 0)
                {
                    String msg = String.Format(TextResources.ERR_ILLEGAL_FLIGHTLEVEL + " ({0})", value);
                    throw new ArgumentException(msg);
                }
                base.BaseValue = value * 100.0;
            }
        }

        #endregion


        #region ToString
        public override String ToString()
        {
            return String.Format("FL{0}", this.Level);
        }
        #endregion
    }

}
