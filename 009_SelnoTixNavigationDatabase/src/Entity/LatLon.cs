namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// Whole-degree position decoded from a grid text such as "N48E011".
    /// </summary>
    public struct LatLon
    {
        public int latitude;
        public int longitude;
    }
}
