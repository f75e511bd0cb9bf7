using System;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.Utility.ASGeometry.Course
{
    /// <summary>
    /// ASpositionCourseCalculator computes the angle between to ASpositions
    /// This function is basis to compute angles between points in pz.
    /// </summary>
    public class AS2DCourseCalculator
    {
        /// <summary>
        /// Calculates the course value
        /// The TCB and DeltaTCB method should use this method for course angle calculation.
        /// </summary>
        /// <returns></returns>
        public static double CalculateCourse(ASVector2 fromVector, ASVector2 toVector)
        {
            // The result is in degrees; on the computed path it comes from 360 minus the radian
            // angle converted to degrees.
            double cc1 = 0;
            double t;
            try
            {
                // When X is ±90 the point is treated as a pole, and the course is fixed because it
                // cannot be computed there.
                if (Math.Abs(fromVector.X) == 90)
                {
                    if (fromVector.X > 0)
                    {
                        cc1 = 180;
                    }
                    else
                    {
                        cc1 = 360;
                    }
                }
                else if (Math.Abs(fromVector.Y - toVector.Y) < 0.0001 &&
                         fromVector.X > toVector.X)
                {
                    cc1 = 180;
                }
                else if (Math.Abs(fromVector.Y - toVector.Y) < 0.0001 &&
                         toVector.X > fromVector.X)
                {
                    cc1 = 360;
                }
                else
                {
                    // The factor is PI/180, which converts degrees to radians. X takes the place
                    // of latitude in the formula, and Y takes the place of longitude.
                    double k1 = 0.017453292519943295 * fromVector.X;
                    double k2 = 0.017453292519943295 * fromVector.Y;
                    double p1 = 0.017453292519943295 * toVector.X;
                    double p2 = 0.017453292519943295 * toVector.Y;
                    // t is the central angle between the two points. It is 0 for equal points,
                    // where the course is 0, as in the Angle copy of this class.
                    t = Math.Acos(ClampUnit((Math.Sin(k1) * Math.Sin(p1)) +
                                  (Math.Cos(k1) * Math.Cos(p1) *
                                   Math.Cos(k2 - p2)))); // direction
                    if (Math.Sin(t) == 0)
                    {
                        return 0.0;
                    }
                    if (Math.Sin(p2 - k2) < 0)
                    {
                        // The sign of sin(p2 - k2) picks which side of the acos result is used,
                        // because acos alone only covers 0 to PI.
                        cc1 = Math.Acos(ClampUnit((Math.Sin(p1) - (Math.Sin(k1) * Math.Cos(t))) /
                                        (Math.Sin(t) * Math.Cos(k1))));
                    }
                    else
                    {
                        double acos =
                            Math.Acos(ClampUnit((Math.Sin(p1) - (Math.Sin(k1) * Math.Cos(t))) /
                                      (Math.Sin(t) * Math.Cos(k1))));
                        cc1 = (2 * Math.PI) - acos;
                    }

                    // 57.2957... is 180/PI, which converts radians to degrees.
                    cc1 = (360 - (cc1 * 57.29577951308232)); //rad to degree
                }

                return cc1;
            }
            catch (Exception ex) // errhandling
            {
                // This only wraps managed exceptions; NaN from an out-of-range Acos is returned
                // without one being thrown.
                throw new Exception("Error in clsPosition.Curs", ex);
            }
        }

        private static double ClampUnit(double value)
        {
            return Math.Max(-1.0, Math.Min(1.0, value));
        }
    }
}
