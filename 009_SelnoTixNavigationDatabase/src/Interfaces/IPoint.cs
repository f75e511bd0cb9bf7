using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// A named point of the navigation database: waypoint, navaid, airport, runway threshold or a
    /// procedure point wrapping one of these.
    /// </summary>
    public interface IPoint
    {
        int Id { get; }
        int PointId { get; }
        string Identifier { get; set; }
        string FIR { get; set; }
        string UIR { get; }
        ISphericalCoordinate Position { get; }
        string ICAO { get; }
        string Name { get; set; }
        string Frequency { get; }
        double MagneticVariation { get; }
        string MagneticVariationString { get; }
        void SetPosition(ISphericalCoordinate position);
    }
}
