/*
 * Pairs an area's descriptive info with its SqlGeography shape.
 */
using Microsoft.SqlServer.Types;

namespace SelnoTix.Utility.GeoTools
{
    public interface IArea
    {
        IAreaInfo Info { get; }
        SqlGeography Geo { get; }
    }
}
