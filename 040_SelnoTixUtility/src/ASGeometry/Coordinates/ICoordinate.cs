using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;

namespace SelnoTix.Utility.ASGeometry.Coordinates
{
    /// <summary>
    /// A 2D or 3D position, either cartesian (x, y, z) or spherical (latitude, longitude,
    /// elevation). Vector2D/Vector3D give the raw components: (x, y, z) or (lat, lon, elevation).
    /// </summary>
    public interface ICoordinate
    {
        bool Is3DCoordinate { get; }
        bool IsCartesian { get; }
        bool IsSpherical { get; }
        ICoordinate As2DCoordinate { get; }
        ASVector2 Vector2D { get; }
        ASVector3 Vector3D { get; }
        double Latitude { get; }
        double Longitude { get; }

        double CalcDistanceTo(ICoordinate other, bool b2DDistance = false);
        IAngle CalcAngleTo(ICoordinate other);
        IAngle CalcAngleTo(ICoordinate refPt1, ICoordinate refPt2);
        ICoordinate GetLowerLeft(ICoordinate other);
        ICoordinate GetUpperRight(ICoordinate other);
        ICoordinate GetUpperLeft(ICoordinate other);
        ICoordinate GetLowerRight(ICoordinate other);
        ICoordinate CalculateOffsetCoordinate(ASVector2 v);
        ICoordinate CalculateOffsetCoordinate(ASVector3 v);
        ICoordinate CalculateMultiplication(double multiplicator);
        ICoordinate CalculateDivision(double divisor);
        string ToWKTString();
    }

    /// <summary>
    /// A coordinate in a cartesian system (<see cref="ASCoord2D{Type}"/>, <see cref="ASCoord3D{Type}"/>).
    /// </summary>
    public interface ICartesianCoordinate : ICoordinate
    {
        double X { get; }
        double Y { get; }
        double Z { get; }
    }

    /// <summary>
    /// A coordinate on the earth's sphere in degrees (<see cref="ASSphereCoord2D{Type}"/>,
    /// <see cref="ASSphereCoord3D{LatLongType, ElevationType}"/>).
    /// </summary>
    public interface ISphericalCoordinate : ICoordinate
    {
        double Elevation { get; }
        double LatitudeInRadians { get; }
        double LongitudeInRadians { get; }
        char LatitudeSymbol { get; }
        int LatitudeDegrees { get; }
        int LatitudeMinutes { get; }
        double LatitudeSeconds { get; }
        char LongitudeSymbol { get; }
        int LongitudeDegrees { get; }
        int LongitudeMinutes { get; }
        double LongitudeSeconds { get; }

        string ToIcaoString();
        string ToDMSString(bool omitSeconds = false);
        string ToGradString(GradientFormat format, string decimalFormat = "", System.IFormatProvider formatProvider = null);
        string LatitudeToFormatedString(ECoordinateFormat format);
        string LongitudeToFormatedString(ECoordinateFormat format);
    }

    /// <summary>
    /// Text layouts of <see cref="ASSphereCoord2D{Type}.ToGradString"/>.
    /// </summary>
    public enum GradientFormat
    {
        DecimalDegrees,
        GradMinSecDegrees,
        GradDecimalDegrees,
        UTMDegrees,
        DegreesMinutesSeconds = GradMinSecDegrees,
        DegreesMinutes = GradDecimalDegrees,
        DegreesAndMinutes = GradDecimalDegrees
    }

    /// <summary>
    /// Text layouts of <see cref="Formating.CoordinateFormatHelper"/>.
    /// </summary>
    public enum ECoordinateFormat
    {
        NOTSET,
        USERNAV_Degree_Minute_Second,
        USERNAV_Degree_MinuteDecimal,
        LetterSinglePrecisionAfterPeriod
    }
}
