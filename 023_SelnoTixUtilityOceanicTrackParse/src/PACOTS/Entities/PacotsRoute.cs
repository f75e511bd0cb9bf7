/*
 * A parsed route: its trimmed text and its elements, in the order they appear.
 */
using System.Collections.Generic;

namespace SelnoTix.Utility.OceanicTrackParser.PACOTS.Entities
{
    public class PacotsRoute
    {
        public string RouteString { get; set; }
        public List<PacotsRouteItem> RouteItems { get; set; } = new List<PacotsRouteItem>();
    }
}
