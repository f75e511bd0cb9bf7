namespace SelnoTix.Utility.OceanicTrackParser.Entities
{
    /// <summary>A track's letter or number (Identifier) and its name as the message gives it, e.g. "TRK A".</summary>
    public class OrganizedTrackIdentifier
    {
        public string Identifier { get; set; }
        public string Name { get; set; }
    }
}
