namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks.NATTrack
{
    /// <summary>
    /// The eastbound North Atlantic tracks.
    /// </summary>
    public class EEastboundNatTrackPublication : EOrganizedTrackPublication, IENATTrackPublication
    {
    }
}
