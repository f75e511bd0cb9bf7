/*
 * Value types hold angles in degrees and positions with an elevation, and GeodeticCalculator
 * converts each angle to radians before it calculates and back to degrees in its results.
 * CalculateGeodeticMeasurement iterates the longitude difference on the auxiliary sphere, and
 * CalculateEndingGlobalCoordinates iterates the angular distance sigma. Both stop when a round
 * changes the value by less than Precision, or after 200 rounds, and both share CoefficientA and
 * DeltaSigma for the ellipsoid series. The calculator keeps no state beyond a constant. Elevation
 * plays no part in the geodesic itself; it only feeds ElevationChange and PointToPointDistance.
 */
using System;

namespace SelnoTix.Utility.ASGeometry.Algorithms.Geodesy
{
    /// <summary>An angle, kept in degrees.</summary>
    public struct Angle
    {
        public Angle(double degrees)
        {
            Degrees = degrees;
        }

        public double Degrees { get; }

        /// <summary>
        /// Straight degree-to-radian scaling, e.g. 180 degrees gives PI.
        /// </summary>
        public double Radians => Degrees * Math.PI / 180.0;

        /// <summary>
        /// Inverse of Radians, e.g. PI / 2 radians becomes an Angle of 90 degrees.
        /// </summary>
        public static Angle FromRadians(double radians) => new Angle(radians * 180.0 / Math.PI);
    }

    /// <summary>A reference ellipsoid: its semi-major axis (metres) and flattening.</summary>
    public class Ellipsoid
    {
        /// <summary>
        /// Semi-major axis 6378137 m and flattening 1 / 298.257223563; the constructor derives a
        /// semi-minor axis of about 6356752.3 m from them.
        /// </summary>
        public static readonly Ellipsoid WGS84 = new Ellipsoid(6378137.0, 1.0 / 298.257223563);

        public Ellipsoid(double semiMajorAxis, double flattening)
        {
            SemiMajorAxis = semiMajorAxis;
            Flattening = flattening;
            // The semi-minor axis is derived once as b = a(1 - f), so the calculator can read a, b
            // and f without recomputing.
            SemiMinorAxis = semiMajorAxis * (1.0 - flattening);
        }

        public double SemiMajorAxis { get; }

        public double SemiMinorAxis { get; }

        public double Flattening { get; }
    }

    /// <summary>A latitude and longitude on the ellipsoid.</summary>
    public struct GlobalCoordinates
    {
        public GlobalCoordinates(Angle latitude, Angle longitude)
        {
            Latitude = latitude;
            Longitude = longitude;
        }

        public Angle Latitude { get; }

        public Angle Longitude { get; }
    }

    /// <summary>Coordinates with an elevation (metres) above the ellipsoid.</summary>
    public struct GlobalPosition
    {
        public GlobalPosition(GlobalCoordinates coordinates, double elevation)
        {
            Coordinates = coordinates;
            Elevation = elevation;
        }

        public GlobalCoordinates Coordinates { get; }

        public Angle Latitude => Coordinates.Latitude;

        public Angle Longitude => Coordinates.Longitude;

        public double Elevation { get; }
    }

    /// <summary>The way from one position to another: distances in metres and the azimuths at both ends.</summary>
    public class GeodeticMeasurement
    {
        public GeodeticMeasurement(double ellipsoidalDistance, Angle azimuth, Angle reverseAzimuth, double elevationChange)
        {
            EllipsoidalDistance = ellipsoidalDistance;
            Azimuth = azimuth;
            ReverseAzimuth = reverseAzimuth;
            ElevationChange = elevationChange;
        }

        public double EllipsoidalDistance { get; }

        /// <summary>The distance along the ellipsoid together with the change of elevation.</summary>
        public double PointToPointDistance => Math.Sqrt(EllipsoidalDistance * EllipsoidalDistance + ElevationChange * ElevationChange);

        public Angle Azimuth { get; }

        public Angle ReverseAzimuth { get; }

        public double ElevationChange { get; }
    }

    /// <summary>
    /// Geodesics on an ellipsoid by Vincenty's formulae: the way between two positions (inverse problem) and the
    /// end of a way of given start, azimuth and length (direct problem).
    /// </summary>
    public class GeodeticCalculator
    {
        /// <summary>
        /// Convergence limit, in radians, for the change of lambda in the inverse method and of
        /// sigma in the direct method between two rounds.
        /// </summary>
        private const double Precision = 1e-12;

        public GeodeticMeasurement CalculateGeodeticMeasurement(Ellipsoid ellipsoid, GlobalPosition start, GlobalPosition end)
        {
            double a = ellipsoid.SemiMajorAxis, b = ellipsoid.SemiMinorAxis, f = ellipsoid.Flattening;
            double l = end.Longitude.Radians - start.Longitude.Radians;
            // The reduced latitude atan((1 - f) tan(lat)) moves the point onto the auxiliary
            // sphere that the iteration works on.
            double u1 = Math.Atan((1 - f) * Math.Tan(start.Latitude.Radians));
            double u2 = Math.Atan((1 - f) * Math.Tan(end.Latitude.Radians));
            double sinU1 = Math.Sin(u1), cosU1 = Math.Cos(u1), sinU2 = Math.Sin(u2), cosU2 = Math.Cos(u2);
            double elevationChange = end.Elevation - start.Elevation;

            // Lambda starts at the plain longitude difference, as on a sphere; the loop overwrites
            // the other values in its first round.
            double lambda = l, sinSigma = 0, cosSigma = 1, sigma = 0, cosSqAlpha = 1, cos2SigmaM = 0, sinLambda = 0, cosLambda = 1;
            // If the change never drops below Precision, the values of the 200th round are used
            // and no error is raised.
            for (int i = 0; i < 200; i++)
            {
                sinLambda = Math.Sin(lambda);
                cosLambda = Math.Cos(lambda);
                sinSigma = Math.Sqrt(Math.Pow(cosU2 * sinLambda, 2) + Math.Pow(cosU1 * sinU2 - sinU1 * cosU2 * cosLambda, 2));
                // Coincident points give sinSigma 0; returning here keeps only the elevation
                // change and avoids dividing by sinSigma on the next lines.
                if (sinSigma == 0)
                    return new GeodeticMeasurement(0, new Angle(0), new Angle(0), elevationChange);
                cosSigma = sinU1 * sinU2 + cosU1 * cosU2 * cosLambda;
                sigma = Math.Atan2(sinSigma, cosSigma);
                double sinAlpha = cosU1 * cosU2 * sinLambda / sinSigma;
                cosSqAlpha = 1 - sinAlpha * sinAlpha;
                // cosSqAlpha is 0 for a line along the equator, so cos2SigmaM is set to 0 instead
                // of dividing by it.
                cos2SigmaM = cosSqAlpha != 0 ? cosSigma - 2 * sinU1 * sinU2 / cosSqAlpha : 0;
                double c = f / 16 * cosSqAlpha * (4 + f * (4 - 3 * cosSqAlpha));
                double previous = lambda;
                // The new lambda is compared with the previous one to decide whether the loop has
                // converged.
                lambda = l + (1 - c) * f * sinAlpha * (sigma + c * sinSigma * (cos2SigmaM + c * cosSigma * (-1 + 2 * cos2SigmaM * cos2SigmaM)));
                if (Math.Abs(lambda - previous) < Precision)
                    break;
            }

            // uSq is 0 on a sphere (a equal to b); CoefficientA then gives 1 and DeltaSigma gives
            // 0, so the distance reduces to b * sigma.
            double uSq = cosSqAlpha * (a * a - b * b) / (b * b);
            double deltaSigma = DeltaSigma(uSq, sinSigma, cosSigma, cos2SigmaM);
            double distance = b * CoefficientA(uSq) * (sigma - deltaSigma);
            double azimuth = Math.Atan2(cosU2 * sinLambda, cosU1 * sinU2 - sinU1 * cosU2 * cosLambda);
            // Adding PI turns the direction at the end point around, so it faces back toward the
            // start.
            double reverseAzimuth = Math.Atan2(cosU1 * sinLambda, -sinU1 * cosU2 + cosU1 * sinU2 * cosLambda) + Math.PI;
            // Both azimuths pass through Normalized, which maps Atan2 output into [0, 2PI); for
            // example, -PI/2 becomes 3PI/2, which is 270 degrees.
            return new GeodeticMeasurement(distance, Normalized(azimuth), Normalized(reverseAzimuth), elevationChange);
        }

        public GlobalCoordinates CalculateEndingGlobalCoordinates(Ellipsoid ellipsoid, GlobalCoordinates start, Angle startBearing, double distance)
        {
            double a = ellipsoid.SemiMajorAxis, b = ellipsoid.SemiMinorAxis, f = ellipsoid.Flattening;
            double alpha1 = startBearing.Radians;
            double sinAlpha1 = Math.Sin(alpha1), cosAlpha1 = Math.Cos(alpha1);
            double tanU1 = (1 - f) * Math.Tan(start.Latitude.Radians);
            // Sine and cosine of the reduced latitude come from its tangent through 1/sqrt(1 +
            // tan²), without calling Atan.
            double cosU1 = 1 / Math.Sqrt(1 + tanU1 * tanU1), sinU1 = tanU1 * cosU1;
            // sigma1 is the angular distance on the auxiliary sphere from the equator to the
            // start, measured along the start bearing.
            double sigma1 = Math.Atan2(tanU1, cosAlpha1);
            double sinAlpha = cosU1 * sinAlpha1;
            double cosSqAlpha = 1 - sinAlpha * sinAlpha;
            double uSq = cosSqAlpha * (a * a - b * b) / (b * b);
            // b * A gives the metres per radian of sigma, so distance / bA is the first, spherical
            // guess for sigma.
            double bA = b * CoefficientA(uSq);

            double sigma = distance / bA, sinSigma = Math.Sin(sigma), cosSigma = Math.Cos(sigma), cos2SigmaM = Math.Cos(2 * sigma1 + sigma);
            for (int i = 0; i < 200; i++)
            {
                cos2SigmaM = Math.Cos(2 * sigma1 + sigma);
                sinSigma = Math.Sin(sigma);
                cosSigma = Math.Cos(sigma);
                double previous = sigma;
                // Each round adds the DeltaSigma correction, computed from the previous sigma, to
                // the spherical guess.
                sigma = distance / bA + DeltaSigma(uSq, sinSigma, cosSigma, cos2SigmaM);
                if (Math.Abs(sigma - previous) < Precision)
                    break;
            }
            // The loop's sine and cosine values belong to the sigma before the last update, so
            // they are recomputed from the final sigma.
            sinSigma = Math.Sin(sigma);
            cosSigma = Math.Cos(sigma);
            cos2SigmaM = Math.Cos(2 * sigma1 + sigma);

            double tmp = sinU1 * sinSigma - cosU1 * cosSigma * cosAlpha1;
            double latitude = Math.Atan2(sinU1 * cosSigma + cosU1 * sinSigma * cosAlpha1, (1 - f) * Math.Sqrt(sinAlpha * sinAlpha + tmp * tmp));
            double lambda = Math.Atan2(sinSigma * sinAlpha1, cosU1 * cosSigma - sinU1 * sinSigma * cosAlpha1);
            double c = f / 16 * cosSqAlpha * (4 + f * (4 - 3 * cosSqAlpha));
            double l = lambda - (1 - c) * f * sinAlpha * (sigma + c * sinSigma * (cos2SigmaM + c * cosSigma * (-1 + 2 * cos2SigmaM * cos2SigmaM)));
            // Adding 3PI and taking the remainder of 2PI maps the longitude into [-PI, PI) for
            // sums above -3PI; in degrees, 170 + 20 = 190 gives (190 + 540) % 360 - 180 = -170.
            double longitude = (start.Longitude.Radians + l + 3 * Math.PI) % (2 * Math.PI) - Math.PI;
            return new GlobalCoordinates(Angle.FromRadians(latitude), Angle.FromRadians(longitude));
        }

        /// <summary>
        /// Series factor in uSq; it gives exactly 1 for uSq 0.
        /// </summary>
        private static double CoefficientA(double uSq) => 1 + uSq / 16384 * (4096 + uSq * (-768 + uSq * (320 - 175 * uSq)));

        private static double DeltaSigma(double uSq, double sinSigma, double cosSigma, double cos2SigmaM)
        {
            // Series factor in uSq; for uSq 0 it is 0, so the returned correction is also 0.
            double b = uSq / 1024 * (256 + uSq * (-128 + uSq * (74 - 47 * uSq)));
            return b * sinSigma * (cos2SigmaM + b / 4 * (cosSigma * (-1 + 2 * cos2SigmaM * cos2SigmaM)
                - b / 6 * cos2SigmaM * (-3 + 4 * sinSigma * sinSigma) * (-3 + 4 * cos2SigmaM * cos2SigmaM)));
        }

        /// <summary>
        /// Adding 2PI before the remainder lifts negative Atan2 results; an input of 2PI (Atan2
        /// returning PI, plus PI) wraps to 0.
        /// </summary>
        private static Angle Normalized(double radians) => Angle.FromRadians((radians + 2 * Math.PI) % (2 * Math.PI));
    }
}
