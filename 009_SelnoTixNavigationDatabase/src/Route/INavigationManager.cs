namespace SelnoTix.NavigationDatabase.Route
{
    /// <summary>
    /// Gives access to the loaded navigation repository.
    /// </summary>
    public interface INavigationManager
    {
        NavigationRepository Repository { get; }
    }
}
