namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// Marks a domain entity (route, crew member, RAD limit...).
    /// </summary>
    public interface IEntity
    {
    }
}
