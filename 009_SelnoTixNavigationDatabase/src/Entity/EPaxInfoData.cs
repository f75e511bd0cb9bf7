/*
 * Plain data record holding an id, a type, two text fields and a latitude/longitude position, with
 * no behaviour.
 */
namespace SelnoTix.NavigationDatabase.Entity
{
    public class EPaxInfoData
    {
        public int Id { get; set; }
        public string Type { get; set; }
        public string Text1 { get; set; }
        public string Text2 { get; set; }
        public double Lat { get; set; }
        public double Lon { get; set; }
    }
}
