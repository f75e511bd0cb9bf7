/*
 * Gathers airport information from three sources and writes it back out. Loading reads the
 * navigation dataset valid at a given date, the user-defined airports CSV and the additional-info
 * XML into dictionaries keyed by upper-cased identifier, then merges them per identifier into
 * DataProviderData objects. A source that fails yields an empty dictionary plus its exception
 * message in the feedback list, so the remaining sources still load. Saving converts one airport
 * to an XElement stored under its ICAO, and two export methods either lay out an A3 PDF page or
 * download an external PDF. The navigation manager and the runway and contact-detail classes below
 * supply and hold this data.
 */
namespace WPFModule.AirportInformation.Services.DataAccess
{
    using ceTe.DynamicPDF;
    using ceTe.DynamicPDF.PageElements;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;
    using CSVData = System.String[];

    /// <summary>
    /// 
    /// </summary>
    internal class DataProvider : IDataProvider
    {
        #region Fields
        /// <summary>
        /// Set once in the constructor: the user and control panel service serve only the external
        /// PDF download, file IO serves every load, save and download, the object manager serves
        /// only the XML save and the navigation manager serves only the navigation load.
        /// </summary>
        private ASInterfaces.UserInterfaces.IUser _user;
        private SelnoTix.Foundation.ASWebServices.Interfaces.IControlPanelService _acukwikDataService;
        private IFileIO _fileIO;
        private IDataObjectManager _dataObjectManager;
        private INavigationDataManager _navigationDataManager;
        #endregion Fields

        #region Constructors
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="user"></param>
        /// <param name="acukwikDataService"></param>
        /// <param name="fileIO"></param>
        /// <param name="navigationDataManager"></param>
        /// <param name="dataObjectManager"></param>
        public DataProvider(ASInterfaces.UserInterfaces.IUser user,
            SelnoTix.Foundation.ASWebServices.Interfaces.IControlPanelService acukwikDataService,
            IFileIO fileIO,
            INavigationDataManager navigationDataManager,
            IDataObjectManager dataObjectManager)
        {
            _user = user;
            _acukwikDataService = acukwikDataService;
            _fileIO = fileIO;
            _navigationDataManager = navigationDataManager;
            _dataObjectManager = dataObjectManager;
        }
        #endregion Constructors

        #region Public Methods
        /// <summary>
        /// Save Airport Information.
        /// </summary>
        /// <param name="airportInformation"></param>
        /// <param name="feedback"></param>
        /// <returns></returns>
        public bool SaveAirportInformation(IDataProviderData airportInformation, out List<string> feedback)
        {
            // Created before any work so the caller always receives a non-null list, empty on
            // success.
            feedback = new List<string>();
            var xmlFeedback = string.Empty;

            // XML
            var success = SaveXMLData(airportInformation, out xmlFeedback);

            // Success is judged by the feedback text: a non-blank message from the XML save
            // becomes the single feedback entry and the method returns false.
            if (!string.IsNullOrWhiteSpace(xmlFeedback))
            {
                feedback.Add(xmlFeedback);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Generate Airport Information PDF.
        /// </summary>
        /// <param name="data"></param>
        /// <param name="fileName"></param>
        /// <param name="feedback"></param>
        /// <returns></returns>
        public string GenerateAirportInformationPDF(IDataProviderData data, string fileName, out List<string> feedback)
        {
            // Created before the try so the catch below can report into it.
            feedback = new List<string>();

            try
            {
                // FONTS
                var regularFont = Font.Helvetica;
                var boldFont = Font.HelveticaBold;

                // FONT SIZES
                var fontSizeRegular = 12;
                var fontSizeSmall = 13;

                // COLUMN GROUPS
                var columnGroup1Width = 80;
                // Every row advances Y by 15 points.
                var columnGroup1Height = 15;
                var columnGroup2BaseX = 20;
                var columnGroup2Offset = 90;

                // Seven column x positions, 90 apart from 20: 20, 110, 200, 290, 380, 470 and 560.
                var ColumnGroup2_Col1X = columnGroup2BaseX;
                var ColumnGroup2_Col2X = columnGroup2BaseX + columnGroup2Offset * 1;
                var ColumnGroup2_Col3X = columnGroup2BaseX + columnGroup2Offset * 2;
                var ColumnGroup2_Col4X = columnGroup2BaseX + columnGroup2Offset * 3;
                var ColumnGroup2_Col5X = columnGroup2BaseX + columnGroup2Offset * 4;
                var ColumnGroup2_Col6X = columnGroup2BaseX + columnGroup2Offset * 5;
                var ColumnGroup2_Col7X = columnGroup2BaseX + columnGroup2Offset * 6;

                // Top of the first row; Y only ever grows, so the page fills from top to bottom.
                var Y = 30;

                // PAGE 
                var page = new Page(PageSize.A3, PageOrientation.Portrait);

                // AIRPORT GENERAL
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_General_ICAO, (float)ColumnGroup2_Col1X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                // Each general row pairs a bold caption at x 20 with its value at x 110, and null
                // values print as empty. Labels are 80 wide and 13 high with 12-point text.
                page.Elements.Add(new Label(data.ICAO ?? string.Empty, (float)ColumnGroup2_Col2X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular)); Y += columnGroup1Height;
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_General_IATA, (float)ColumnGroup2_Col1X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                page.Elements.Add(new Label(data.IATA ?? string.Empty, (float)ColumnGroup2_Col2X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular)); Y += columnGroup1Height;
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_General_Name, (float)ColumnGroup2_Col1X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                page.Elements.Add(new Label(data.Name ?? string.Empty, (float)ColumnGroup2_Col2X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular)); Y += columnGroup1Height;
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_General_Latitude, (float)ColumnGroup2_Col1X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                page.Elements.Add(new Label(data.FormatedLatitude.ToString() ?? string.Empty, (float)ColumnGroup2_Col2X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular)); Y += columnGroup1Height;
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_General_Longitude, (float)ColumnGroup2_Col1X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                page.Elements.Add(new Label(data.FormatedLongitude.ToString() ?? string.Empty, (float)ColumnGroup2_Col2X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular)); Y += columnGroup1Height;
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_General_Elevation, (float)ColumnGroup2_Col1X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                page.Elements.Add(new Label(data.Elevation ?? string.Empty, (float)ColumnGroup2_Col2X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular)); Y += columnGroup1Height;
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_General_RunwayLength, (float)ColumnGroup2_Col1X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                page.Elements.Add(new Label(data.RunwayLength ?? string.Empty, (float)ColumnGroup2_Col2X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular)); Y += columnGroup1Height;
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_General_Var, (float)ColumnGroup2_Col1X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                // Var is the last general row and does not advance Y itself; the double step below
                // covers that row and adds one blank row.
                page.Elements.Add(new Label(data.Var ?? string.Empty, (float)ColumnGroup2_Col2X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular));

                // Trace: the eight general rows from Y 30 put Var at 135, so this step moves to
                // 165 for the contact header row.
                Y += columnGroup1Height * 2;

                // CONTACT DETAILS HEADER
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_Contacts_Header, (float)ColumnGroup2_Col1X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                // The bold column headers take the same seven x positions that the contact rows
                // use below.
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_Contacts_Name, (float)ColumnGroup2_Col2X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_Contacts_Phone, (float)ColumnGroup2_Col3X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_Contacts_Mobile, (float)ColumnGroup2_Col4X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_Contacts_Fax, (float)ColumnGroup2_Col5X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_Contacts_Email, (float)ColumnGroup2_Col6X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_Contacts_Remarks, (float)ColumnGroup2_Col7X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));

                // The first contact row lands at 180.
                Y += columnGroup1Height;

                // CONTACT DETAILS
                foreach (var item in data.Details)
                {
                    // One row per contact, 15 points apart, so with n contacts the loop ends at Y
                    // = 180 + 15n. An empty Details list leaves only the header row.
                    page.Elements.Add(new Label(item.Header ?? string.Empty, (float)ColumnGroup2_Col1X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular));
                    page.Elements.Add(new Label(item.Name ?? string.Empty, (float)ColumnGroup2_Col2X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular));
                    page.Elements.Add(new Label(item.Telephone ?? string.Empty, (float)ColumnGroup2_Col3X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular));
                    // The Mobile column is filled from Data1.
                    page.Elements.Add(new Label(item.Data1 ?? string.Empty, (float)ColumnGroup2_Col4X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular));
                    page.Elements.Add(new Label(item.Fax ?? string.Empty, (float)ColumnGroup2_Col5X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular));
                    page.Elements.Add(new Label(item.Email ?? string.Empty, (float)ColumnGroup2_Col6X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular));
                    page.Elements.Add(new Label(item.Remarks ?? string.Empty, (float)ColumnGroup2_Col7X, Y, columnGroup1Width, fontSizeSmall, regularFont, fontSizeRegular));
                    Y += columnGroup1Height;
                }

                // Leaves one blank row before the remarks header, which lands at 195 + 15n.
                Y += columnGroup1Height;


                // AIRPORT REMARKS HEADER
                page.Elements.Add(new Label(Resources.LocalizedText.AirportInformationView_AdditionalInfo_Remarks, (float)ColumnGroup2_Col1X, Y, columnGroup1Width, fontSizeSmall, boldFont, fontSizeRegular));

                // The remarks text area starts at 210 + 15n; it spans 630 points (7 × 90) across
                // and is 600 high.
                Y += columnGroup1Height;

                // AIRPORT REMARKS
                page.Elements.Add(new TextArea(data.Remarks ?? string.Empty, (float)ColumnGroup2_Col1X, Y, columnGroup2Offset * 7, 600, regularFont, fontSizeRegular));

                // DOCUMENT
                var document = new Document();
                // The document holds this single page.
                document.Pages.Add(page);

                // Returns whatever the file IO layer returns for the saved file; fileName is
                // passed on without an extension being added.
                return _fileIO.SavePDFToFile(document, fileName);
            }
            catch (Exception ex)
            {
                // Any failure while building or saving the page gives null, with the exception
                // message as the only feedback entry.
                feedback.Add(ex.Message);
                return null;
            }

        }

        /// <summary>
        /// Get AcuKwik PDF.
        /// </summary>
        /// <param name="data"></param>
        /// <param name="fileName"></param>
        /// <param name="feedback"></param>
        /// <returns></returns>
        public string GetAcuKwikPDF(IDataProviderData data, string fileName, out List<string> feedback)
        {
            feedback = new List<string>();

            try
            {
                // The link is requested for the current user and the airport's ICAO, then
                // downloaded under fileName with .pdf appended.
                var url = _acukwikDataService.GetAcuKwikLink(_user, data.ICAO);
                return _fileIO.DownloadFile(url, fileName + ".pdf");
            }
            catch (Exception ex)
            {
                // A failed link request or download returns null, with the exception message in
                // feedback.
                feedback.Add(ex.Message);
                return null;
            }


        }

        /// <summary>
        /// Get a list of airports.
        /// </summary>
        /// <param name="datetime"></param>
        /// <param name="feedback"></param>
        /// <returns></returns>
        public IEnumerable<IDataProviderData> GetAirportList(DateTime datetime, out List<string> feedback)
        {
            feedback = new List<string>();

            // NAV
            var navFeedback = string.Empty;
            // Each source reports into its own string and returns an empty dictionary on failure,
            // so one broken source still lets the others load.
            var navData = GetAirportsFromNAV(datetime, out navFeedback);

            if (!string.IsNullOrWhiteSpace(navFeedback))
            {
                // Messages are collected in source order: navigation, CSV, then XML.
                feedback.Add(navFeedback);
            }

            // CSV
            var csvFeedback = string.Empty;
            var csvData = GetAirportsFromUserDefinedAirportsCSV(out csvFeedback);

            if (!string.IsNullOrWhiteSpace(csvFeedback))
            {
                feedback.Add(csvFeedback);
            }

            // XML
            var xmlFeedback = string.Empty;
            var xmlData = GetAirportsFromAdditionalInfoXML(out xmlFeedback);

            if (!string.IsNullOrWhiteSpace(xmlFeedback))
            {
                feedback.Add(xmlFeedback);
            }

            // DATA
            var results = AssembleAirportData(navData, csvData, xmlData);

            // Results are returned even when feedback holds messages, so the list can be partial
            // and callers have to check both.
            return results;
        } 
        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// 
        /// </summary>
        /// <param name="airportInformation"></param>
        /// <param name="xmlFeedback"></param>
        /// <returns></returns>
        private bool SaveXMLData(IDataProviderData airportInformation, out string xmlFeedback)
        {
            xmlFeedback = string.Empty;

            try
            {
                // save contain
                var currentAirportInformationData = _dataObjectManager.ConvertToXElement(airportInformation);
                // The airport is stored under its ICAO; a failure in either the conversion or the
                // save is caught below.
                _fileIO.SaveXMLToDataFile(currentAirportInformationData, airportInformation.ICAO);

                if (!string.IsNullOrWhiteSpace(xmlFeedback))
                {
                    return false;
                }

            }
            catch (Exception ex)
            {
                // The exception text becomes the feedback, which SaveAirportInformation treats as
                // failure.
                xmlFeedback = ex.Message;
                return false;
            }

            return true;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="navData"></param>
        /// <param name="csvData"></param>
        /// <param name="xmlData"></param>
        /// <returns></returns>
        private IEnumerable<IDataProviderData> AssembleAirportData(IDictionary<string, SelnoTix.NavigationDatabase.Entity.EAirport> navData, IDictionary<string, CSVData> csvData, IDictionary<string, XElement> xmlData)

        {
            // Identifiers come only from the navigation and CSV keys, so an airport found only in
            // the XML never appears in the result. Keys are upper-cased and de-duplicated, so ABCD
            // present in both sources gives one entry.
            var navList = navData.Keys.Select(x => { return x.ToUpper(); }).ToList();
            navList.AddRange(csvData.Keys.Select(x => { return x.ToUpper(); }).ToList());
            var names = navList.Distinct();

            var data = new List<IDataProviderData>();


            foreach (var identifier in names)
            {
                // Lookups below use the upper-cased identifier, which matches the upper-cased NAV,
                // CSV and XML keys.
                var airportInformationSource = new DataProviderData();

                // Add nav info
                if (navData.ContainsKey(identifier))
                {
                    // Sources are applied to each entry in a fixed order: navigation, then CSV,
                    // then XML.
                    var addData = navData[identifier];
                    airportInformationSource.AddDataFromNavDataset(addData);
                }

                // Add csv info
                if (csvData.ContainsKey(identifier))
                {
                    var addData = csvData[identifier];
                    airportInformationSource.AddDataFromCSV(addData);
                }

                // The check runs after navigation and CSV data but before XML, so XML data alone
                // cannot keep an entry that has no ICAO.
                if (string.IsNullOrWhiteSpace(airportInformationSource.ICAO))
                {
                    continue; // needs at least valid 'ICAO' to store information, otherwise there is no meaning.
                }

                // Add xml info  
                if (xmlData.ContainsKey(identifier))
                {
                    var addData = xmlData[identifier];
                    airportInformationSource.AddDataFromXML(addData);
                }

                // Only entries that passed the ICAO check are added, in the order of the merged
                // identifier list.
                data.Add(airportInformationSource);
            }

            return data;
        }


        /// <summary>
        /// This method reads a small XML file
        /// </summary>
        /// <param name="feedback"></param>
        /// <returns></returns>
        private Dictionary<string, XElement> GetAirportsFromAdditionalInfoXML(out string feedback)
        {
            feedback = string.Empty;

            try
            {
                var airportData = new Dictionary<string, XElement>();

                // A null load result or a missing ArrayOfClsAirportInfo element gives an empty
                // dictionary with no feedback, because the null-conditional chain stops before the
                // loop.
                var currentAirportInformationData = _fileIO.LoadXMLFromDataFile()?.Element("ArrayOfClsAirportInfo")?.Elements("clsAirportInfo")?.ToList(); ;
                if (currentAirportInformationData != null)
                {
                    foreach (var item in currentAirportInformationData)
                    {
                        // Entries with a missing or blank ICAO element are skipped, and the key is
                        // upper-cased to match the navigation and CSV keys.
                        var identifier = item?.Element("ICAO")?.Value?.ToUpper();

                        if (!string.IsNullOrWhiteSpace(identifier))
                        {
                            if (airportData.ContainsKey(identifier))
                            {
                                airportData[identifier] = item; // key already exists. Assume only one needed for now.
                            }
                            else
                            {
                                airportData.Add(identifier, item); // add new key
                            }
                        }
                    }
                }

                return airportData;

            }
            catch (Exception ex)
            {
                // A read or parse failure drops anything already collected and returns an empty
                // dictionary with the message.
                feedback = ex.Message;
                return new Dictionary<string, XElement>();
            }
        }


        /// <summary>
        /// Get the airport from the 'Definitive Aerodrome' file (UserApt.csv), if it exists.
        /// </summary>
        /// <param name="feedback"></param>
        /// <returns></returns>
        private IDictionary<string, CSVData> GetAirportsFromUserDefinedAirportsCSV(out string feedback)
        {
            var data = new Dictionary<string, CSVData>();

            feedback = string.Empty;
            try
            {
                // Each CSV line is a string array whose first field is taken as the airport
                // identifier.
                var csv = _fileIO.LoadCSVDataFromDataFile();

                if (csv != null)
                {
                    foreach (var line in csv)
                    {
                        try
                        {
                            // Keyed by the upper-cased first field; a repeated identifier, such as
                            // ABCD on two lines, makes Add throw, and that error is rethrown with
                            // the identifier in its message.
                            data.Add(line[0].ToUpper(), line);
                        }
                        catch (Exception ex)
                        {
                            throw new Exception($"Please correct the 'User Defined Airport' data (UserApt.csv). Error concerning {line[0]} - {ex.Message}");
                        }

                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure, including a single bad line, discards every CSV airport, not only
                // the line that failed.
                feedback = ex.Message;
                data = new Dictionary<string, CSVData>();
            }

            return data;

        }

        /// <summary>
        /// Get airports from the NAV dataset.
        /// </summary>
        /// <param name="datetime"></param>
        /// <param name="feedback"></param>
        /// <returns></returns>
        private IDictionary<string, SelnoTix.NavigationDatabase.Entity.EAirport> GetAirportsFromNAV(DateTime datetime, out string feedback)
        {
            feedback = string.Empty;
            try
            {
                // A null result is replaced by an empty dictionary below, so the merge never
                // receives null.
                var data = _navigationDataManager.GetNavigationData(datetime);

                if (data == null)
                {
                    return new Dictionary<string, SelnoTix.NavigationDatabase.Entity.EAirport>();
                }

                return data;
            }
            catch (Exception ex)
            {
                // On any failure the navigation source contributes nothing, and its message goes
                // to feedback.
                feedback = ex.Message;
                return new Dictionary<string, SelnoTix.NavigationDatabase.Entity.EAirport>();
            }

        }


        #endregion Private Methods
    }
}

namespace WPFModule.AirportInformation.Services.DataAccess
{
    using SelnoTix.NavigationDatabase.Entity;
    using ceTe.DynamicPDF;
    using ceTe.DynamicPDF.PageElements;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;

    /// <summary>
    /// 
    /// </summary>
    internal class NavigationDataManager : INavigationDataManager
    {

        #region Public Methods
        /// <summary>
        /// Get Navigation Data containing airport information.
        /// </summary>
        /// <param name="dateTime"></param>
        /// <returns></returns>
        public Dictionary<string, EAirport> GetNavigationData(DateTime dateTime)
        {
            // Takes the installed navigation datasets from the application settings, picks the
            // most recent one valid for dateTime, and opens its repository through the shared
            // accessor.
            var installedVersions = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data();
            var mostRecentValidInstalledNavVersion = installedVersions.GetMostRecentValidNAVDataSet(dateTime, false);
            var viewItem = new SelnoTix.UIUtilities.NavCycleSelector.NAVCycleViewItem(mostRecentValidInstalledNavVersion);
            var repository = SelnoTix.Domain.ASRoute.NavigationDataManagerAccessor.Instance(viewItem.DataSet).Repository;

            var airports = repository.Airports;

            var returnData = new Dictionary<string, EAirport>();

            foreach (EAirport item in airports)
            {
                // Keys are upper-cased identifiers; two airports sharing an identifier make Add
                // throw, which GetAirportsFromNAV catches and turns into an empty set plus
                // feedback.
                returnData.Add(item.Identifier.ToUpper(), item);
            }

            return returnData;
        } 
        #endregion Public Methods
    }
}
namespace WPFModule.AirportInformation.Services.DataAccess
{
    /// <summary>
    /// 
    /// </summary>
    public class RunwayData : IRunwayData
    {
        /// <summary>
        /// 
        /// </summary>
        public string Name { get; internal set; }

        /// <summary>
        /// 
        /// </summary>
        public string Length { get; internal set; }
    }
}
namespace WPFModule.AirportInformation.Services.DataAccess
{
    /// <summary>
    /// 
    /// </summary>
    public class DetailsData : IDetailsData
    {
        /// <summary>
        /// 
        /// </summary>
        public string Header { get; set; }

        /// <summary>
        /// 
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// 
        /// </summary>
        public string Telephone { get; set; }

        /// <summary>
        /// 
        /// </summary>
        public string Fax { get; set; }

        /// <summary>
        /// 
        /// </summary>
        public string Email { get; set; }

        /// <summary>
        /// 
        /// </summary>
        public string Remarks { get; set; }

        /// <summary>
        /// 
        /// </summary>
        public string Data1 { get; set; }

        /// <summary>
        /// 
        /// </summary>
        public string Data2 { get; set; }

        /// <summary>
        /// 
        /// </summary>
        public string Data3 { get; set; }

        /// <summary>
        /// 
        /// </summary>
        public string Data4 { get; set; }
    }
}
