/*
 * Loads border-crossing permits from a semicolon-separated permit.csv file and keeps them in
 * memory until the file changes. The constructor requires the file to exist and subscribes to a
 * file-change reload strategy. When that strategy reports a change, the cached list is cleared and
 * DataChanged is raised, so the next GetPermits call reads the file again. One column mapping,
 * built by CreateCsvMapping, serves both reading and the static IntegrityCheck, so the two stay in
 * step.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.ASGeography.Entity;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;

namespace SelnoTix.Domain.BorderIntersection.Managers.PermitManager
{
    public class BorderIntersectionPermitsCSVAdapter : IBorderIntersectionPermitsAdapter, IMUserDataAdapter
    {
        // Logging
        private readonly ASLog log = ASLogManager.Instance.GetLogger(typeof(BorderIntersectionPermitsCSVAdapter));
        /// <summary>
        /// Reading and IntegrityCheck both look for this file name.
        /// </summary>
        private const string filename = "permit.csv";

        private readonly ASFileName csvPath;
        /// <summary>
        /// Acts as a lazy cache, and an empty list means the file still has to be read.
        /// </summary>
        private List<BorderIntersectionPermit> permits;

        public BorderIntersectionPermitsCSVAdapter(string dirPath, IUser user)
        {
            this.permits = new List<BorderIntersectionPermit>();
            // The path is joined with a backslash, so dirPath should not end in a separator.
            this.csvPath = new ASFileName($"{dirPath}\\{filename}");
            // A missing file fails construction, so no adapter exists without a permit file.
            if (!this.csvPath.Exists)
            {
                throw new Exception($"{filename} not found, path was: {this.csvPath.Name}");
            }

            // The strategy watches this file and triggers ReloadStrategy_DataChanged when it
            // changes.
            this.ReloadStrategy = new MFileChangedDataReloadStrategy(this.csvPath);
            this.ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }
        public event EventHandler DataChanged;
        protected virtual void OnDataChanged(EventArgs e)
        {
            DataChanged?.Invoke(this, e);
        }

        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // Only the cache is dropped here, and the file is read again on the next GetPermits
            // call.
            this.permits = new List<BorderIntersectionPermit>();
            this.OnDataChanged(new EventArgs());
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }
        public void Clean()
        {
            throw new NotImplementedException();
        }

        public IEnumerable<BorderIntersectionPermit> GetPermits()
        {
            if (this.permits.Count == 0)
            {
                // The mapping is rebuilt on each read, and its header count is checked before any
                // rows are parsed.
                var mapper = CreateCsvMapping();
                var headerCount = mapper.GetHeaders().Length;
                // The mapping defines columns 0 to 12, so 13 is expected. Adding or removing a
                // column means changing this value as well.
                const int expectedHeaders = 13;
                if (headerCount != expectedHeaders)
                {
                    throw new Exception($"'{filename}' -  Missing columns - Mapped '{headerCount}' - Expected '{expectedHeaders}'");
                }

                this.permits = ASCSVHelper.readCsvFile<BorderIntersectionPermit>(this.csvPath.Name, mapper, ';', false);
            }

            return this.permits;
        }

        private static CsvMapper<BorderIntersectionPermit> CreateCsvMapping()
        {
            var countryCodeConverter = new MGenericConverter<IECountryCode>(str => new EStateCode(str), country => country.Code);
            // A blank cell gives an empty list. Otherwise the cell is upper-cased and split on
            // single spaces, so "de fr" gives DE and FR. Writing a value back joins the codes with
            // one space.
            var countryCodeConverterList = new MGenericConverter<List<IECountryCode>>(str => new List<IECountryCode>(!string.IsNullOrWhiteSpace(str) ? str.ToUpperInvariant().Split(' ').Select(code => new EStateCode(code)).Cast<IECountryCode>() : new List<IECountryCode>()), list => string.Join(" ", list.Select(x => x.Code)));
            // Used for both the STS and flight-number columns, and treats text the same way as the
            // country-code list.
            var stringCSVConverter = new MGenericConverter<List<string>>(str => new List<string>(!string.IsNullOrWhiteSpace(str)? str.ToUpperInvariant().Split(' '): new string[]{ }), list => string.Join(" ", list));
            // Each space-separated token becomes an aircraft type with that ICAO id, upper-cased.
            var aircraftTypesConverter = new MGenericConverter<List<IEAircraftType>>(str => new List<IEAircraftType>(!string.IsNullOrWhiteSpace(str) ? str.ToUpperInvariant().Split(' ').Select(code => new EAircraftType { ICAOId = code }).Cast<IEAircraftType>() : new List<IEAircraftType>()), list => string.Join(" ", list.Select(x => x.ICAOId)));
            var csvMapper = new CsvMapper<BorderIntersectionPermit>();
            csvMapper.SetMapping(0, x => x.STS);
            csvMapper.setConverter(0, stringCSVConverter);
            csvMapper.SetMapping(1, x => x.AirCraftTypes);
            csvMapper.setConverter(1, aircraftTypesConverter);
            csvMapper.SetMapping(2, x => x.FltNumbers);
            csvMapper.setConverter(2, stringCSVConverter);
            csvMapper.SetMapping(3, rmk => rmk.DepartureFromDateTime);
            csvMapper.setConverter(3, ASCSVHelper.DateTimeConverter);
            csvMapper.SetMapping(4, rmk => rmk.DepartureToDateTime);
            csvMapper.setConverter(4, ASCSVHelper.DateTimeEndOfDateConverter);
            csvMapper.SetMapping(5, rmk => rmk.Weekdays);
            csvMapper.setConverter(5, ASCSVHelper.WeekDaysConverter);
            csvMapper.SetMapping(6, rmk => rmk.DepartureCountryCode);
            csvMapper.setConverter(6, countryCodeConverter);
            csvMapper.SetMapping(7, rmk => rmk.CountryCode);
            csvMapper.setConverter(7, countryCodeConverter);
            csvMapper.SetMapping(8, rmk => rmk.DestinationCountryCode);
            csvMapper.setConverter(8, countryCodeConverter);
            // Columns 9 to 12 have no converter set and are mapped as given.
            csvMapper.SetMapping(9, rmk => rmk.EntryPoint);
            csvMapper.SetMapping(10, rmk => rmk.ATCRoute);
            csvMapper.SetMapping(11, rmk => rmk.ExitPoint);
            csvMapper.SetMapping(12, rmk => rmk.Permit);

            return csvMapper;
        }

        /// <summary>
        /// Finds the permit directory for the account and checks the file there against the
        /// template copy in templateDir and a configuration file in configurationDir, using the
        /// same mapping as GetPermits.
        /// </summary>
        public static void IntegrityCheck(string templateDir, string configurationDir, IAccount account)
        {
            var fileName = new ASFileName(Path.Combine(((MDirectoryAddress)new MBorderIntersectionPermitsLocator().ResolveLocation(MBorderIntersectionPermitsDefaultLocation.Create(account))).Path, filename));
            var csvFile = Path.Combine(templateDir, fileName.FileName);
            // The configuration file has the CSV's base name with the extension "csc", which gives
            // "permit.csc".
            var configFile = Path.Combine(configurationDir, Path.ChangeExtension(fileName.FileName,"csc"));
            var mapper = CreateCsvMapping();
            ASCSVHelper.IntegrityCheck(fileName.Name, configFile, csvFile, mapper);
        }
    }
}
