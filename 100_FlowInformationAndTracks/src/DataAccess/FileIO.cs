/*
 * Init stores the folder paths and the license key that every later call uses, so it must run
 * first. Finding a file checks only that it exists. Saving writes a timestamped PDF under the save
 * directory.
 */
using System;
using System.IO;
using ceTe.DynamicPDF;

namespace FlowInformationAndTracks.DataAccess
{
  /// <summary>
  /// Reads the messages of the weather data folder and writes the generated PDFs to the user's
  /// temporary PDF folder.
  /// </summary>
  internal class FileIO : IFileIO
  {
    private string _wxFolderPath;
    private string _saveDirectory;
    private string _dynamicPDFLicenseKey;

    public void Init(string wxFolderPath, string saveDirectory, string dynamicPdfLicense)
    {
      _wxFolderPath = wxFolderPath;
      _saveDirectory = saveDirectory;
      _dynamicPDFLicenseKey = dynamicPdfLicense;
    }

    public string FindWXFile(string fileName)
    {
      string path = Path.Combine(_wxFolderPath, fileName);
      return File.Exists(path) ? path : null;
    }

    public string ReadFile(string filePath)
    {
      return File.ReadAllText(filePath);
    }

    public string SavePDFToFile(Document document, string fileName)
    {
      Document.AddLicense(_dynamicPDFLicenseKey);
      Directory.CreateDirectory(_saveDirectory);
      // The name gets a yyyyMMddHHmmss prefix in local time, so two saves in the same second share
      // one name.
      string localFileName = Path.Combine(_saveDirectory, DateTime.Now.ToString("yyyyMMddHHmmss") + "_" + fileName);
      document.Draw(localFileName);
      return localFileName;
    }
  }
}
