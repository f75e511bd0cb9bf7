namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Class decribes an eastbound level definition
    /// </summary>
    public class ENATTrackEastboundLevelDefinition : EOrganizedTrackLevelDefinition
    {

    }
}
