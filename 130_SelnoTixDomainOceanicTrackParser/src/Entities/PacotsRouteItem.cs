/*
 * Wraps a navigation point and exposes its identifier, position, FIR and id; while Point is null
 * the first three read as null and PointId as -1.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.OceanicTrackParser.Entities
{
    
    public class PacotsRouteItem
    {
        public string Identifier { get { return Point != null ? Point.Identifier : null; } }

        public ISphericalCoordinate Position {  get { return Point != null ? Point.Position : null; } }

        public string FIR { get { return Point != null ? Point.FIR : null; } }

        public int PointId { get { return Point != null ? Point.Id : -1; } }
        public IPoint Point { get; set; }
    }
}
