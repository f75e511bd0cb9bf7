namespace SelnoTix.UIUtilities.Route
{
    /// <summary>
    /// A route point as a list shows it.
    /// </summary>
    public interface IRoutePointViewItem
    {
        string Waypoint { get; }

        string Name { get; }

        string CoordinateString { get; }
    }
}
