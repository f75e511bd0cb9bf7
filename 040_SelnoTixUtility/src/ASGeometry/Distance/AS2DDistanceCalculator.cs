/*
 * Computes the great-circle distance between two positions given in degrees, reading X as latitude
 * and Y as longitude, with the haversine formula. The private helpers convert degrees to radians
 * for Sin and Cos and build arcsine from Atan; the central angle is returned in arc minutes. Each
 * step wraps any exception in a plain Exception.
 */
using SelnoTix.Utility.ASGeometry.Coordinates;
using System;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Ressources;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Utility.ASGeometry.Distance
{
    public class AS2DDistanceCalculator
    {
        public static double CalculateDistance(ASVector2 fromVector, ASVector2 toVector)
        {
            var gcDistance = 0d;

            try
            {
                // Example: from (0,0) to (0,1) the latitude term is 0 and the root is sin(0.5°),
                // so Asn gives 0.5° in radians and doubling gives 1°.
                gcDistance = 2 * Asn(Math.Sqrt(Math.Pow(Sinus((fromVector.X - toVector.X) / 2), 2) +
                                               Cosinus(fromVector.X) * Cosinus(toVector.X) *
                                               Math.Pow(Sinus((fromVector.Y - toVector.Y) / 2), 2)));
                // Radians to degrees (×180/π), then to arc minutes (×60): the 1° example above
                // becomes 60.
                gcDistance = gcDistance * 180 * 60 / Math.PI;

                return gcDistance;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in clsPosition.GcDistanceTo", ex);
            }
        }

        private static double Asn(double Angle)
        {
            try
            {
                // Uses asin(a) = 2·atan(a/(1+√(1−a²))), valid for a in [−1, 1]; a = 1 gives
                // 2·atan(1) = π/2.
                return 2.0 * Math.Atan(Angle / (1 + Math.Sqrt(1 - Math.Pow(Angle, 2))));
            }
            catch (Exception ex)
            {
                throw new Exception("Error in clsPosition.Asn", ex);
            }
        }

        private static double Cosinus(double Angle)
        {
            try
            {
                // The argument is in degrees and is converted to radians before Math.Cos.
                return Math.Cos(Angle * Math.PI / 180);
            }
            catch (Exception ex)
            {
                throw new Exception("Error in clsPosition.Cosinus", ex);
            }
        }

        private static double Sinus(double Angle)
        {
            try
            {
                return Math.Sin(Angle * Math.PI / 180);
            }
            catch (Exception ex)
            {
                throw new Exception("Error in clsPosition.Sinus", ex);
            }
        }
    }
}
