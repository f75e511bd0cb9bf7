/*
 * Read-only name and code that identify an area.
 */
namespace SelnoTix.Utility.GeoTools
{
    public interface IAreaInfo
    {
        string Name { get; }
        string Code { get; }
    }
}
