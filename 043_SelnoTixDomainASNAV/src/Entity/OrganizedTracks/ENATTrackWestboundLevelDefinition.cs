namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Class decribes a westbound level definition
    /// </summary>
    public class ENATTrackWestboundLevelDefinition : EOrganizedTrackLevelDefinition
    {

    }
}
