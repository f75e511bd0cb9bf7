/*
 * Holds the map centre as two single-precision floats, plus an integer zoom level.
 */
namespace SelnoTix.Configuration.Contracts.FlightWatch.UiSettings
{
    public class MapState
    {
        public float CenterLat { get; set; }
        public float CenterLng { get; set; }
        public int Zoom { get; set; }
    }
}
