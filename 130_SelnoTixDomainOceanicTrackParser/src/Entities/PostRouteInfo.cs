/*
 * Groups a track's remarks with any further routes, whose items the parser also resolves.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.OceanicTrackParser.Entities
{
    
    public class PostRouteInfo
    {
        public string Remarks { get; set; }
        public List<PacotsRoute> Routes { get; set; }
    }
}
