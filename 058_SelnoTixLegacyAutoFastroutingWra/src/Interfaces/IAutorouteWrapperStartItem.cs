/*
 * Declares a route start point with id, identifier, FIR, coordinates, name and a Type saying
 * whether it is an airport, waypoint or user-defined waypoint.
 */
namespace SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
{
    public interface IAutorouteWrapperStartItem
    {
        int PointId { get; set; }
        string Identifier { get; set; }
        string FIR { get; set; }
        double Latitude { get; set; }
        double Longitude { get; set; }
        string Name { get; set; }
        AutorouteWrapperStartItemType Type { get; set; }
    }
}
