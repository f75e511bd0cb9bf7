namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    /// <summary>
    /// Provides methods for layout file access and handling.
    /// </summary>
    public interface IFileIO
    {
        /// <summary>
        /// Returns the file paths in the directory that match the search pattern.
        /// </summary>
        string[] GetFilesInFolder(string directory, string pattern);
        /// <summary>
        /// Returns false when the file could not be written.
        /// </summary>
        bool SaveXMLToFile(string filePath, string xmlContent);
        string LoadXMLFromFile(string filePath);
        bool DeleteFile(string filePath);
    }
}
