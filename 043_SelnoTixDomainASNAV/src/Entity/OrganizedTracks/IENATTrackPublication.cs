namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// The North Atlantic tracks of one direction, as one message published them.
    /// </summary>
    public interface IENATTrackPublication
    {
        int GetIdentifier();
        int MinimumFlightlevel { get; set; }
        int MaximumFlightlevel { get; set; }
        IEOrganizedTrackCollection Tracks { get; set; }
        IEOrganizedTrackMessageIdentifier OrganizedTrackMessageIdentifier { get; set; }
    }
}
