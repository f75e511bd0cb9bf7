using System.Collections.Generic;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks.NATTrack
{
    /// <summary>
    /// One part of a NAT track message: its header and the tracks it defines.
    /// </summary>
    public class ENATTrackMessagePart
    {
        public ENATTrackMessageHeader Header { get; set; }
        public List<EOrganizedTrack> Tracks { get; set; }
    }
}
