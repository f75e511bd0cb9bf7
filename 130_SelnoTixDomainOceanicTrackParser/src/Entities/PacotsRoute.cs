/*
 * Pairs a route's raw text with its parsed items, both starting empty rather than null so callers
 * can append at once.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.OceanicTrackParser.Entities
{
    
    public class PacotsRoute
    {

        public PacotsRoute()
        {
            RouteString = string.Empty;
            RouteItems = new List<PacotsRouteItem>();
        }
        public string RouteString { get; set; }
        public List<PacotsRouteItem> RouteItems { get; set; }
    }
}
