namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks.NATTrack
{
    /// <summary>
    /// The westbound North Atlantic tracks.
    /// </summary>
    public class EWestboundNatTrackPublication : EOrganizedTrackPublication, IENATTrackPublication
    {
    }
}
