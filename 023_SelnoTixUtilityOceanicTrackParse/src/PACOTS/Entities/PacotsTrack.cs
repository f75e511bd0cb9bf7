/*
 * One parsed track: the raw message body, the id, the validity, the main route and what follows
 * it. IsValid is false when any parsing step reported a problem, and ValidationText lists those
 * problems one per line.
 */
using SelnoTix.Utility.OceanicTrackParser.Entities;
using SelnoTix.Utility.OceanicTrackParser.General;

namespace SelnoTix.Utility.OceanicTrackParser.PACOTS.Entities
{
    /// <summary>One Pacific organised track of a track message (TDM).</summary>
    public class PacotsTrack
    {
        public string Body { get; set; }
        public OrganizedTrackIdentifier Identifier { get; set; }
        public TrackValidity Validity { get; set; }
        public PacotsRoute Route { get; set; }
        public PostRouteInfo PostRouteInfo { get; set; }
        public bool IsValid { get; set; }
        public string ValidationText { get; set; }
    }
}
