using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// A runway: its threshold point, its airport, bearings and length.
    /// </summary>
    public interface IRunway : IPoint
    {
        IAirport Airport { get; set; }
        ASAngle Bearing { get; }
        ASLength Length { get; set; }
    }
}
