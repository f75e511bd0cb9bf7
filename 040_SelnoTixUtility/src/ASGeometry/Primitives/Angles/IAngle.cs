namespace SelnoTix.Utility.ASGeometry.Primitives.Angles
{
    /// <summary>
    /// Unit in which an angle value is given or read.
    /// </summary>
    public enum AngleSystemType
    {
        Degree,
        Radian
    }

    /// <summary>
    /// An angle readable in degrees or radians (<see cref="ASAngle"/>, <see cref="ASDegreeAngle"/>).
    /// </summary>
    public interface IAngle
    {
        AngleSystemType AngleType { get; }
        double Radian { get; set; }
        double Degree { get; set; }
        double RadianRev { get; set; }
        double GetAngleValue(AngleSystemType type);
    }
}
