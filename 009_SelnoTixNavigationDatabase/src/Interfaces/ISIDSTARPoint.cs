namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// Marks a point of a SID, STAR or approach path.
    /// </summary>
    public interface ISIDSTARPoint : IPoint
    {
    }
}
