using Microsoft.SqlServer.Types;

namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// Grid minimum off-route altitude cell: its height and its shape on the earth.
    /// </summary>
    public interface IEGridMora
    {
        string Height { get; }
        SqlGeography GetSpatialShape();
    }
}
