using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDatabase.Route
{
    /// <summary>
    /// Marks a wrapper whose path is an approach's missed-approach segment.
    /// </summary>
    public interface IMissedApproachWrapper : ISidStarWrapper
    {
    }
}
