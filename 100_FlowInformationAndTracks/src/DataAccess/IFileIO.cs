using ceTe.DynamicPDF;

namespace FlowInformationAndTracks.DataAccess
{
  internal interface IFileIO
  {
    void Init(string wxFolderPath, string saveDirectory, string dynamicPdfLicense);

    /// <summary>
    /// Full path of the file in the weather data folder, or null when it is not there.
    /// </summary>
    string FindWXFile(string fileName);

    string ReadFile(string filePath);

    string SavePDFToFile(Document document, string fileName);
  }
}
