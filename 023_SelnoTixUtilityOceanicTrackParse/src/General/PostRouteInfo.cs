using System.Collections.Generic;
using SelnoTix.Utility.OceanicTrackParser.PACOTS.Entities;

namespace SelnoTix.Utility.OceanicTrackParser.General
{
    /// <summary>What follows a track's route: the connecting routes (RTS/) and the remark lines (RMK/).</summary>
    public class PostRouteInfo
    {
        public List<PacotsRoute> AdditionalRoutes { get; set; } = new List<PacotsRoute>();
        public List<string> RemarkLines { get; set; } = new List<string>();

        public string GetRemarks()
        {
            return string.Join(" ", RemarkLines);
        }
    }
}
