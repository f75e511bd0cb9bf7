namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// An oceanic track segment. The reader and the repository only hold a list of these; no
    /// code fills it yet.
    /// </summary>
    public class OceanicEdge
    {
    }
}
