namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// Enumerations shared by the navigation entities.
    /// </summary>
    public static class Enums
    {
        public enum ENumberOfEngines
        {
            Unknown = 0
        }
    }
}
