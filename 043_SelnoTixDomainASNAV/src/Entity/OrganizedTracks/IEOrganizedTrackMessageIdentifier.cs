using System;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Names a track message and the time its tracks are valid.
    /// </summary>
    public interface IEOrganizedTrackMessageIdentifier
    {
        DateTime ValidFrom { get; set; }
        DateTime ValidTo { get; set; }
        string Name { get; set; }
        int Number { get; set; }
    }
}
