/*
 * Merges airport data from up to three sources into one set of properties: a navigation database
 * record, a semicolon-split CSV row and an XML element of additional info. The navigation and CSV
 * methods reject a record whose identifier differs, ignoring case, from an ICAO that is already
 * set. They overwrite a property only with a non-blank or parsable value, so fields that a later
 * source leaves empty keep their earlier values. The XML method supplies only remarks and contact
 * details and does no identifier check. Each accepted call keeps its raw input in a private field.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Formating;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace WPFModule.AirportInformation.Services.DataAccess
{
    internal class DataProviderData : IDataProviderData
    {
        #region Irrelevant Propertys for IAirportInformationData
        /// <summary>
        /// Raw input of the last accepted call of each Add method; the conversion steps read from
        /// these fields after they are stored.
        /// </summary>
        private string[] _dataFromCsv;
        private EAirport _dataFromNav;
        private XElement _dataFromXml;
        #endregion

        #region Properties for IAirportInformationData
        /// <summary>
        /// Set by whichever Add method first supplies a non-blank identifier; once set, it decides
        /// which later navigation and CSV records are accepted.
        /// </summary>
        public string ICAO { get; internal set; }
        public string IATA { get; internal set; }
        public string Name { get; internal set; }

        public double? Latitude { get; internal set; }
        public double? Longitude { get; internal set; }

        /// <summary>
        /// Elevation, RunwayLength and Var are kept as display text, not numbers, whichever source
        /// fills them.
        /// </summary>
        public string Elevation { get; internal set; }

        public string RunwayLength { get; internal set; }

        public string Var { get; internal set; }

        public string PCN { get; internal set; }

        public string FireCat { get; internal set; }

        public string Remarks { get; set; }

        public IEnumerable<IRunwayData> Runways { get; internal set; }

        public IEnumerable<IDetailsData> Details { get; set; }

        public string FormatedLatitude { get; internal set; }
        public string FormatedLongitude { get; internal set; }
        #endregion

        #region Methods

        /// <summary>
        /// Takes remarks only when they are non-blank. Replaces Details wholesale with one
        /// DetailsData per child of the Details element. A null element short-circuits both
        /// lookups, so nothing changes. Returns true in every case that does not throw.
        /// </summary>
        internal bool AddDataFromXML(XElement dataFromXml)
        {
            _dataFromXml = dataFromXml;
            var reMa = _dataFromXml?.Element("Remarks").Value;
            if (!string.IsNullOrWhiteSpace(reMa))
                Remarks = reMa;
            var details = _dataFromXml?.Element("Details").Elements();
            if (details != null)
            {
                var cont = new List<DetailsData>();
                foreach (var c in details)
                {
                    var cd = new DetailsData()
                    {
                        Header = c.Element("HeaderText")?.Value,
                        Name = c.Element("Name")?.Value,
                        Telephone = c.Element("Telephone")?.Value,
                        Fax = c.Element("Fax")?.Value,
                        Email = c.Element("Email")?.Value,
                        Remarks = c.Element("Remarks")?.Value,
                        Data1 = c.Element("Data1")?.Value,
                        Data2 = c.Element("Data2")?.Value,
                        Data3 = c.Element("Data3")?.Value,
                        Data4 = c.Element("Data4")?.Value
                    };
                    cont.Add(cd);
                }
                Details = cont;
            }
            return true;
        }

        public bool AddDataFromNavDataset(EAirport navData)
        {
            if (navData == null)
                return false;
            // The check ignores case, so an ICAO of "abcd" accepts a record with identifier
            // "ABCD". A blank ICAO accepts any record.
            if(!string.IsNullOrWhiteSpace(ICAO) && ICAO.ToUpper() != navData.Identifier.ToUpper())    //falscher Datensatz
                return false;
            _dataFromNav = navData;

            #region Convert to Output
            if (!string.IsNullOrWhiteSpace(_dataFromNav.Identifier))
                ICAO = _dataFromNav.Identifier;
            if (!string.IsNullOrWhiteSpace(_dataFromNav.IATA))
                IATA = _dataFromNav.IATA;
            if (!string.IsNullOrWhiteSpace(_dataFromNav.Name))
                Name = _dataFromNav.Name;
            if (_dataFromNav.Position?.Latitude != null)
                Latitude = _dataFromNav.Position.Latitude;
            if (_dataFromNav.Position?.Longitude != null)
                Longitude = _dataFromNav.Position.Longitude;
            // The value is turned into text before the blank check, so only an empty or whitespace
            // result keeps the previous string.
            if (!string.IsNullOrWhiteSpace(_dataFromNav.AirportElevation.ToString()))
                Elevation = _dataFromNav.AirportElevation.ToString();
            if (!string.IsNullOrWhiteSpace(_dataFromNav.LongestRunwayLength.ToString()))
                RunwayLength = _dataFromNav.LongestRunwayLength.ToString();
            if (!string.IsNullOrWhiteSpace(_dataFromNav.MagneticVariation.ToString()))
                Var = _dataFromNav.MagneticVariation.ToString();

            // Both formatted coordinates are overwritten only when Position is present.
            if (navData.Position != null)
            {
                FormatedLatitude = CoordinateFormatHelper.LatitudeToFormatedString(navData.Position);
                FormatedLongitude = CoordinateFormatHelper.LongitudeToFormatedString(navData.Position);
            }

            // When the record carries runways, the list is rebuilt from scratch and replaces any
            // earlier Runways. A null list leaves both Runways and the RunwayLength set above
            // unchanged.
            if (_dataFromNav.Runways != null)
            {
                List<RunwayData> runways = new List<RunwayData>();
                foreach (var r in _dataFromNav.Runways)
                {
                    RunwayData ru = new RunwayData()
                    {
                        Name = r.Identifier,
                        Length = r.Length.ToString()
                    };
                    runways.Add(ru);
                }
                //Longest Runway
                if (_dataFromNav.Runways.Any())
                {
                    try
                    {
                        var lenght = _dataFromNav.Runways.OrderByDescending(r => r.Length).First().Length;
                        string res = lenght.ToStringWithoutUnit(lenght.Unit, 0);
                        RunwayLength = res;
                    }
                    catch (Exception) { }
                }
                Runways = runways;
            }
            #endregion
            return true;
        }

        /// <summary>
        /// Reads columns by position: 0 ICAO, 1 name, 2 latitude, 3 longitude, 4 variation, 5
        /// elevation, 6 runway length, 7 IATA. An array shorter than eight entries throws
        /// IndexOutOfRangeException. Column 0 is compared with ICAO before anything is stored.
        /// </summary>
        internal bool AddDataFromCSV(string[] csvData)
        {
            if (csvData == null)
                return false;
            if (!string.IsNullOrWhiteSpace(ICAO) && ICAO.ToUpper() != csvData[0].ToUpper())    //falscher Datensatz
                return false;
            _dataFromCsv = csvData;

            #region Convert to output
            if (!string.IsNullOrWhiteSpace(_dataFromCsv[0]))
                ICAO = _dataFromCsv[0];
            if (!string.IsNullOrWhiteSpace(_dataFromCsv[7]))
                IATA = _dataFromCsv[7];
            if (!string.IsNullOrWhiteSpace(_dataFromCsv[1]))
                Name = _dataFromCsv[1];

            // double.TryParse uses the current culture. Text that does not parse, such as "n/a",
            // keeps the previous coordinate.
            if (double.TryParse(_dataFromCsv[2], out double lat))
                Latitude = lat;
            if (double.TryParse(_dataFromCsv[3], out double lon))
                Longitude = lon;

            if (!string.IsNullOrWhiteSpace(_dataFromCsv[5]))
                Elevation = _dataFromCsv[5];
            if (!string.IsNullOrWhiteSpace(_dataFromCsv[6]))
                RunwayLength = _dataFromCsv[6];
            if (!string.IsNullOrWhiteSpace(_dataFromCsv[4]))
                Var = _dataFromCsv[4];

            // The formatted strings follow the merged Latitude and Longitude values.
            if (Latitude.HasValue && Longitude.HasValue)
            {
                // Because the merged values are used, a CSV row without coordinates still
                // refreshes both strings from coordinates set by an earlier navigation record.
                var pos = new ASSphereCoord2D(Latitude.Value, Longitude.Value);
                FormatedLatitude = CoordinateFormatHelper.LatitudeToFormatedString(pos);
                FormatedLongitude = CoordinateFormatHelper.LongitudeToFormatedString(pos);
            }

            #endregion
            return true;
        }
        #endregion
    }
}
