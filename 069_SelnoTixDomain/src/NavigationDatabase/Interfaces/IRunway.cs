using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// Runway of an airport in the navigation database.
    /// </summary>
    public interface IRunway
    {
        string Identifier { get; }
        ISphericalCoordinate Position { get; }
        IAirport Airport { get; set; }
        ASLength Length { get; set; }
    }
}
