/*
 * Handles the module's file access. It reads user-defined airports from a semicolon-separated
 * file, loads and rewrites an XML file of additional airport info, saves PDF documents and
 * downloads files into a save directory. Init supplies every path and the license key and must run
 * first, because the other methods read only those fields. Saved and downloaded files get a
 * timestamp prefix. The XML file is created with an empty root the first time it is loaded or
 * saved.
 */
using ceTe.DynamicPDF;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Xml;
using System.Xml.Linq;

namespace WPFModule.AirportInformation.Services.DataAccess
{
    class FileIO : IFileIO
    {
        string _additionalInfoXMLFilePath = null;
        string _userDefinedAirportsCSVFilePath = null;
        string _saveDirectory;
        string _dynamicPDFLicenseKey;

        /// <summary>
        /// Only stores the values; no path is checked or created here.
        /// </summary>
        public void Init(string additionalInfoXMLFilePath, string userDefinedAirportsCSVFilePath, string saveDirectory, string dynamicPdfLicense)
        {
            _additionalInfoXMLFilePath = additionalInfoXMLFilePath;
            _userDefinedAirportsCSVFilePath = userDefinedAirportsCSVFilePath;
            _saveDirectory = saveDirectory;
            _dynamicPDFLicenseKey = dynamicPdfLicense;
        }

        /// <summary>
        /// Skips the first line as a header and splits every other line on ';' with no quote
        /// handling, so a field containing ';' becomes two columns. A missing file gives an empty
        /// list, while an unset path throws.
        /// </summary>
        public List<string[]> LoadCSVDataFromDataFile()
        {
            var output = new List<string[]>();

            if (string.IsNullOrWhiteSpace(_userDefinedAirportsCSVFilePath))
            {
                throw new ArgumentNullException(nameof(_userDefinedAirportsCSVFilePath));
            }
            if (!File.Exists(_userDefinedAirportsCSVFilePath))
            {
                return output;
            }

            using (var file = new StreamReader(_userDefinedAirportsCSVFilePath))
            {
                int counter = 0;
                while (!file.EndOfStream)
                {
                    string[] line = file.ReadLine().Split(';');
                    if (counter > 0)
                    {
                        output.Add(line);
                    }
                    counter++;
                }
            }
            return output;
        }

        /// <summary>
        /// A missing file is first created holding only the ArrayOfClsAirportInfo root, so a first
        /// load parses that empty root instead of failing.
        /// </summary>
        public XDocument LoadXMLFromDataFile()
        {
            if (string.IsNullOrWhiteSpace(_additionalInfoXMLFilePath))
            {
                throw new ArgumentNullException(nameof(_additionalInfoXMLFilePath));
            }
            if (!File.Exists(_additionalInfoXMLFilePath))
                CreateNewXMLFile();

            string xmlContent;
            using (var file = new StreamReader(_additionalInfoXMLFilePath))
            {
                xmlContent = file.ReadToEnd();
            }
            var doc = XDocument.Parse(xmlContent);
            return doc;
        }

        private bool CreateNewXMLFile()
        {
            var fileInfo = new FileInfo(_additionalInfoXMLFilePath);
            // The parent directory has to exist before the XML writer can create the file.
            Directory.CreateDirectory(fileInfo.Directory.FullName);
            var newDoc = new XDocument();
            newDoc.Add(new XElement("ArrayOfClsAirportInfo"));
            return SaveXDocument(newDoc, _additionalInfoXMLFilePath);
        }

        public string SavePDFToFile(Document document, string fileName)
        {
            fileName = ConvertToUniqueFileName(fileName);

            // The license is registered on the Document type before drawing, and the save
            // directory is created if needed.
            Document.AddLicense(_dynamicPDFLicenseKey);
            Directory.CreateDirectory(_saveDirectory);
            var localFileName = Path.Combine(_saveDirectory, fileName);
            document.Draw(localFileName);
            return localFileName;
        }

        public bool SaveXMLToDataFile(XElement airportInformation, string icao)
        {
            if (string.IsNullOrWhiteSpace(_additionalInfoXMLFilePath))
            {
                throw new ArgumentNullException(nameof(_additionalInfoXMLFilePath));
            }
            // Reloads the file, which also creates it when missing. Then it removes every
            // clsAirportInfo whose ICAO text equals icao exactly, case included, and appends the
            // new element, so saving replaces rather than duplicates the entry for that code.
            var xDocument = LoadXMLFromDataFile();
            xDocument.Element("ArrayOfClsAirportInfo").Elements("clsAirportInfo").Where(x => x.Element("ICAO").Value == icao).DescendantsAndSelf().Remove();
            xDocument.Element("ArrayOfClsAirportInfo").Add(airportInformation);
            var success = SaveXDocument(xDocument, _additionalInfoXMLFilePath);
            return success;
        }

        private bool SaveXDocument(XDocument data, string fullDataFilePath)
        {
            // Indents the output and puts each attribute on its own line; the whole file is
            // rewritten.
            var settings = new XmlWriterSettings();
            settings.Indent = true;
            settings.NewLineOnAttributes = true;
            using (XmlWriter writer = XmlWriter.Create(_additionalInfoXMLFilePath, settings))
            {
                data.Save(writer);
            }
            return true;
        }

        public string DownloadFile(string webUrl, string fileName)
        {
            fileName = ConvertToUniqueFileName(fileName);
            // As in SavePDFToFile, the save directory is created first if it does not exist yet.
            Directory.CreateDirectory(_saveDirectory);
            var localFileName = Path.Combine(_saveDirectory, fileName);
            using (WebClient wc = new WebClient())
            {
                // The call blocks until the download finishes, and the returned path points at the
                // written file.
                wc.DownloadFile(webUrl, localFileName);
            }
            return localFileName;
        }

        private string ConvertToUniqueFileName(string fileName)
        {
            // Prefixes a 14-digit local timestamp and an underscore, so uniqueness holds only to
            // the second: two calls with the same name within one second give the same result.
            var dateTimePrefix = DateTime.Now.ToString("yyyyMMddHHmmss");
            fileName = dateTimePrefix + "_" + fileName;

            return fileName;
        }
    }
}
