/*
 * Places an icon at coordinates held as strings rather than numbers, with an unchecked integer
 * transparency.
 */
namespace SelnoTix.Configuration.Contracts.FlightWatch.UiSettings
{
    public class UserDefinedIcon
    {
        public string Longitude { get; set; }
        public string Latitude { get; set; }
        public int Transparency { get; set; }
        public string Icon { get; set; }
        public string Description { get; set; }
    }
}
