using Telerik.Windows.Controls;

namespace SelnoTix.UIUtilities.Map
{
    /// <summary>
    /// The map tiles of a MapBox-style address from the user's map settings (base map or FIR map),
    /// up to the given zoom level.
    /// </summary>
    public class MapBoxProvider : MapProviderBase
    {
        public MapBoxProvider(string mapUrl, int maxZoomLevel)
        {
            MapUrl = mapUrl;
            MaxZoomLevel = maxZoomLevel;
            SetMapSource(mapUrl);
        }

        public string MapUrl { get; private set; }

        public int MaxZoomLevel { get; private set; }
    }
}
