namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// An item that can be looked up by a key; repositories, adapters and transactions key their
    /// data by it.
    /// </summary>
    public interface Identifiable<IdentifierType>
    {
        IdentifierType GetIdentifier();
    }
}
