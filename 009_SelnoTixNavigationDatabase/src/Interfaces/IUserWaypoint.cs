namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// Marks a point that the user defined rather than one read from the navigation database.
    /// </summary>
    public interface IUserWaypoint : IPoint
    {
    }
}
