using Microsoft.SqlServer.Types;

namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// A one-degree grid cell with its minimum off-route altitude.
    /// </summary>
    public interface IEGridMora
    {
        int Latitude { get; }
        int Longitude { get; }
        string Height { get; }
        SqlGeography GetSpatialShape();
    }
}
