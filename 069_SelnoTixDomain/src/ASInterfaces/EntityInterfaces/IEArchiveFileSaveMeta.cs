namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Interface describing the save metadata for an archived file
    /// </summary>
    public interface IEArchiveFileSaveMeta
    {
        /// <summary>
        /// Metadata given when a file is archived.
        /// </summary>
        string Name { get; set; }

        string Description { get; set; }

        string Path { get; set; }

        string[] Key { get; set; }

        string[] Data { get; set; }
    }
}
