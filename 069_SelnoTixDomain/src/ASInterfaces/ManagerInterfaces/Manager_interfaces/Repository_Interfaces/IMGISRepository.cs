/*
 * Declares a string-keyed repository of geographic areas. It lists all areas, searches by leading
 * text, or looks one up by name. It also answers spatial queries: which area holds a position, and
 * where a segment crosses area borders within a caller-given tolerance, with each crossing
 * returned as a tuple.
 */
using ASInterfaces.ManagerInterfaces;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.Repository_Interfaces
{
    public interface IMGISRepository : IMGenericRepository<string, IEGeoArea>
    {
        ICollection<IEGeoArea> GetAllAreas();
        IEnumerable<IEGeoArea> GetAllAreasStartingWith(string str);
        IEGeoArea GetArea(string str);
        bool TryLocateArea(ISphericalCoordinate pos, out IEGeoArea area);
        bool TryLocateBorderIntersections(ASSegment segment, out List<System.Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> retVal, double fTolerance);
    }
}
