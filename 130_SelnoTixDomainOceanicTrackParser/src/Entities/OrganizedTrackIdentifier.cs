/*
 * Pairs a track identifier with its name; PacotsTrack derives its sort order from these.
 */
namespace SelnoTix.Domain.OceanicTrackParser.Entities
{
    
    public class OrganizedTrackIdentifier
    {
        public string Identifier { get; set; }
        public string Name { get; set; }
    }
}
