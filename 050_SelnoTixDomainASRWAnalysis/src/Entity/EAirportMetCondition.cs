/*
 * Holds weather readings for an airport: a Celsius temperature, a pressure and a raw wind text,
 * from which wind direction and speed are worked out on demand. Each read of WindDirection or
 * WindSpeed parses WindString again through parseWindData, so both values follow the current
 * string and nothing parsed is cached.
 */
using System;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASRWAnalysis.Entity
{
	public class EAirportMetCondition : IEAirportMetCondition
	{
	    private double m_TemperatureC;
	    private ASPressure m_Pressure;
	    private string m_WindString;

	    public EAirportMetCondition()
		{

		}

        public double TemperatureC
        {
            get
            {
                return m_TemperatureC;
            }
            set
            {
                m_TemperatureC = value;
            }
        }

	    public ASPressure Pressure
	    {
            get
            {
                return m_Pressure;
            }
            set
            {
                m_Pressure = value;
            }
        }

        public String WindString
        {
            get
            {
                return m_WindString;
            }
            set
            {
                m_WindString = value;
            }
        }

        /// <summary>
        /// A null or empty WindString yields default(ASAngle); otherwise this returns the direction
        /// from the parse, e.g. "270/15" gives 270 degrees.
        /// </summary>
        public ASAngle WindDirection
        {
            get
            {
                if (string.IsNullOrEmpty(WindString))
                {
                    return default(ASAngle);
                }
                ASAngle direction;
                double speed;

                if (parseWindData(out direction, out speed))
                {
                    return direction;
                }
                else
                {
                    return default(ASAngle);
                }
            }
        }

        /// <summary>
        /// Speed in knots as parsed from WindString, or 0 when the string is null or empty;
        /// "270/15" gives 15.
        /// </summary>
        public double WindSpeed
        {
            get
            {
                if (string.IsNullOrEmpty(WindString))
                {
                    return 0;
                }
                ASAngle direction;
                double speed;

                if (parseWindData(out direction, out speed))
                {
                    return speed;
                }
                else
                {
                    return 0;
                }
            }
        }

        /// <summary>
        /// Splits WindString at its first '/' into a whole-number direction and speed and returns
        /// true on every path, so a malformed part reads as 0 rather than failing. Callers must
        /// rule out a null string first, since IndexOf is called on it directly.
        /// </summary>
        private bool parseWindData(out ASAngle windDirection, out double windSpeedInKnots)
        {

            string s = WindString;

            int iSlashIndex = s.IndexOf("/");
            // Text with no slash, such as "CALM", gives a degree angle built without a value and a
            // speed of zero.
            if (iSlashIndex < 0)
            {
                windDirection = new ASAngle(AngleSystemType.Degree);
                windSpeedInKnots = 0;
                return true; //This is acceptable
            }
            int iWindDir;

            // An empty or non-integer direction falls back to 0, so "/15" and "VRB/05" both give 0
            // degrees with speeds of 15 and 5.
            if ((iSlashIndex == 0) || !int.TryParse(s.Substring(0, iSlashIndex), out iWindDir))
            {
                iWindDir = 0;
            }
            windDirection = new ASAngle((double)iWindDir, AngleSystemType.Degree);

            int iWindSpeed;

            // A trailing slash, as in "270/", leaves no speed text, so the speed becomes 0.
            if ((iSlashIndex == s.Length-1) || !int.TryParse(s.Substring(iSlashIndex + 1), out iWindSpeed))
            {
                iWindSpeed = 0;
            }

            windSpeedInKnots = iWindSpeed;
            return true;
        }
	}
}
