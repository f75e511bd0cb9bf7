using SelnoTix.Geography.Calculations;

namespace SelnoTix.Utility.OceanicTrackParser.PACOTS.Entities
{
    /// <summary>One element of a track route: a fix name or a latitude/longitude, with its position (0/0 when unknown).</summary>
    public class PacotsRouteItem
    {
        public string Identifier { get; set; }
        public Position Position { get; set; }
    }
}
