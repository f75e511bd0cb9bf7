/*
 * Provides thin file-system access for the layout data provider. XML is written by parsing and
 * saving through XDocument and read back as XDocument text. Listing a folder creates it when
 * missing, so a first run lists nothing rather than failing.
 */
using System.IO;
using System.Xml.Linq;

namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    class FileIO : IFileIO
    {
        public bool SaveXMLToFile(string filePath, string xmlContent)
        {
            var xDocument = XDocument.Parse(xmlContent);
            xDocument.Save(filePath);
            return true;
        }

        public string LoadXMLFromFile(string filePath)
        {
            return XDocument.Load(filePath).ToString();
        }

        public string[] GetFilesInFolder(string filePath, string pattern)
        {
            if (!Directory.Exists(filePath))
            {
                Directory.CreateDirectory(filePath);
            }

            return Directory.GetFiles(filePath, pattern);
        }

        /// <summary>
        /// Returns false instead of throwing when the file is absent.
        /// </summary>
        public bool DeleteFile(string filePath)
        {
            if (File.Exists(filePath))
            {
                File.Delete(filePath);
                return true;
            }

            return false;
        }
    }
}
