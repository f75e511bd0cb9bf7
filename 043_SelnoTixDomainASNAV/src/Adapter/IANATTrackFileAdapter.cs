using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks;

namespace SelnoTix.Domain.ASNAV.Adapter
{
    /// <summary>
    /// Gives the NAT track publication of one direction from its message file.
    /// </summary>
    public interface IANATTrackFileAdapter
    {
        IENATTrackPublication GetNATTrackPublication();
    }
}
