namespace SelnoTix.Utility.ASGeometry.Primitives.Angles
{
    /// <summary>
    /// Unit in which an angle value is given or read.
    /// </summary>
    public enum AngleSystemType
    {
        Degree,
        Radian,
        North = 2,
    }

    /// <summary>
    /// An angle readable in degrees or radians (<see cref="ASAngle"/>, <see cref="ASDegreeAngle"/>).
    /// </summary>
    public interface IAngle
    {
        AngleSystemType AngleType { get; }
        double Radian { get; }
        double Degree { get; }
        double RadianRev { get; }
        double GetAngleValue(AngleSystemType type);
    }
}
