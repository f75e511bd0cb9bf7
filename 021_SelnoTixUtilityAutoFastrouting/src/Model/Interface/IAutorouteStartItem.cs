namespace SelnoTix.Utility.AutoFastrouting.Model.Interface
{
    public enum AutorouteStartItemType
    {
        RouteItem,
        Airport,
        UserDefinedWaypoint
    }

    /// <summary>Where a search starts: a NAV2 point by id, or a user-defined waypoint by its own values.</summary>
    public interface IAutorouteStartItem
    {
        int PointId { get; }
        string Identifier { get; }
        string FIR { get; }
        double Latitude { get; }
        double Longitude { get; }
        string Name { get; }
        AutorouteStartItemType Type { get; }
    }

    /// <summary>Where a search ends when it does not end at the destination airport.</summary>
    public interface IAutorouteEndItem
    {
        int PointId { get; }
        string Identifier { get; }
        string FIR { get; }
        double Latitude { get; }
        double Longitude { get; }
        string Name { get; }
    }

    /// <summary>A fixed leg at the start of the route.</summary>
    public interface IStartRouteItem
    {
        Point Point { get; }
        int Flightlevel { get; }
        string AirwayIdentifier { get; }
        string ConnectionType { get; }
    }
}
