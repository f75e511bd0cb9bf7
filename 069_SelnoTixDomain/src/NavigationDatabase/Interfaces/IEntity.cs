namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// Marks a domain entity (crew member, navigation item, RAD flight level limit, standard route).
    /// </summary>
    public interface IEntity
    {
    }
}
