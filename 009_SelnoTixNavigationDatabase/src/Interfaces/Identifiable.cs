namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// An entity that can name itself by a key of type T.
    /// </summary>
    public interface Identifiable<T>
    {
        T GetIdentifier();
    }
}
