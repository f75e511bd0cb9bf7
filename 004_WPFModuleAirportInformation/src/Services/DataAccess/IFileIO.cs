/*
 * Contract for the module's file access: reading CSV and XML data files, saving XML for an
 * airport, saving PDF documents and downloading files.
 */
using System.Collections.Generic;
using System.Xml.Linq;
using ceTe.DynamicPDF;

namespace WPFModule.AirportInformation.Services.DataAccess
{
    public interface IFileIO
    {
        List<string[]> LoadCSVDataFromDataFile();

        XDocument LoadXMLFromDataFile();

        bool SaveXMLToDataFile(XElement element, string icao);

        string SavePDFToFile(Document document, string fileName);

        string DownloadFile(string webUrl, string fileName);

        /// <summary>
        /// Takes the XML and CSV data file paths, a save directory and a DynamicPDF license string.
        /// </summary>
        void Init(string additionalInfoXMLFilePath, string userDefinedAirportsCSVFilePath, string saveDirectory, string dynamicPdfLicense);
    }
}
