/*
 * Loads fuel statistics from a semicolon-separated CSV file in a given directory and keeps them in
 * memory until the file changes. The constructor builds the file path, only logs a warning if the
 * file is missing, and subscribes to a file-change reload strategy. When that strategy fires, the
 * cache is emptied and DataChanged is raised. The next GetFuelStatistics call then parses the file
 * again, using a seven-column mapping whose aircraft-type column is resolved through the user's
 * aircraft repository. The static IntegrityCheck builds the same mapping to compare a template
 * file against a configuration file.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity.FuelStatistics;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelStatistics;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using System.IO;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;
using System.Collections;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelStatistics {
    public class MFuelStatisticsCsvAdapter : IMFuelStatisticsAdapter, IMUserDataAdapter {

        private static ASLog Log = ASLogManager.Instance.GetLogger(typeof(MFuelStatisticsCsvAdapter));
        private readonly ASFileName csvPath;

        private readonly IMAircraftRepository aircraftRepo;
        /// <summary>
        /// In-memory cache; an empty list is read as "not loaded", so a file with no data rows is
        /// parsed again on every GetFuelStatistics call.
        /// </summary>
        private List<IEFuelStatistic> fuelStatistics;
        private const string Filename = "fuelstat.csv";

        public event EventHandler DataChanged;

        public MFuelStatisticsCsvAdapter(string dirPath, global::ASInterfaces.UserInterfaces.IUser user) {
            // The mapping resolves aircraft types against this user's repository.
            aircraftRepo = EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
            fuelStatistics = new List<IEFuelStatistic>();
            // The path is joined with a backslash, so a dirPath of "data" gives
            // "data\fuelstat.csv".
            csvPath = new ASFileName(string.Format("{0}\\{1}", dirPath, Filename));

            // A missing file is not an error here: GetFuelStatistics skips parsing and returns the
            // empty cache.
            if (!csvPath.Exists) {
                Log.Warning(string.Format("{0} not found, path was: {1}", Filename, csvPath.Name));
            }

            ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
            // Ties cache invalidation to changes of the file at csvPath.
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        private void ReloadStrategy_DataChanged(object sender, EventArgs e) {
            // Emptying the cache is what makes the next GetFuelStatistics call read the file
            // again.
            fuelStatistics.Clear();
            OnDataChanged(new EventArgs());
        }

        /// <summary>
        /// Maps each CSV column index to an entity property; columns 2 to 5 get explicit
        /// converters, and the others use the mapper's default handling.
        /// </summary>
        private static CsvMapper<EFuelStatistic> CreateCsvMapping(IMAircraftRepository aircraftRepo) {
            var _mapper = new CsvMapper<EFuelStatistic>();
            _mapper.SetMapping(0, x => x.DepartureAirportIcaoCode);
			_mapper.SetMapping(1, x => x.DestinationAirportIcaoCode);
			_mapper.SetMapping(2, x => x.TypeOfAircraft);
			// The aircraft-type converter is built from the repository passed in; IntegrityCheck
			// passes null because it only needs the column layout.
			_mapper.setConverter(2, GenericCSVConverters.GetTypeofAircraftConverter(aircraftRepo));
			_mapper.SetMapping(3, x => x.NumberOfFlights);
            _mapper.setConverter(3, ASCSVHelper.NullableIntConverter());
            _mapper.SetMapping(4, x => x.StatisticPercent95);
            _mapper.setConverter(4, ASCSVHelper.NullableIntConverter());
            _mapper.SetMapping(5, x => x.StatisticPercent99);
            _mapper.setConverter(5, ASCSVHelper.NullableIntConverter());
            _mapper.SetMapping(6, x => x.Notes);
            return _mapper;
        }
        /// <summary>
        /// Raises DataChanged with this adapter as sender, and does nothing when there are no
        /// subscribers.
        /// </summary>
        protected virtual void OnDataChanged(EventArgs e) {
            if (DataChanged != null)
                DataChanged(this, e);
        }

        public IEnumerable<IEFuelStatistic> GetFuelStatistics() {
            // The file is parsed only when it exists and the cache is empty.
            if (csvPath.Exists && fuelStatistics.Count == 0) {
                var _mapper = CreateCsvMapping(aircraftRepo);
                var mapLength = _mapper.GetHeaders().Length;
                // Guards the mapping itself, not the file: if the SetMapping calls are changed so
                // they no longer define seven columns, reading fails here with a plain Exception.
                if (mapLength != 7) throw new Exception(string.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'", Filename, mapLength, 7));
                var getFuelStatistics = ASCSVHelper.readCsvFile<EFuelStatistic>(csvPath.Name, _mapper, ';', false);
                // Replaces the cache with a new list typed as the interface.
                fuelStatistics = getFuelStatistics.ToList<IEFuelStatistic>();
            }
            return fuelStatistics;
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }

        public void Clean() { }

        /// <summary>
        /// Resolves the account's default fuel-statistics directory only to get the file name, then
        /// checks a template copy against a configuration copy.
        /// </summary>
        public static void IntegrityCheck(string templateDir, string configurationDir, global::ASInterfaces.UserInterfaces.IAccount account) {

            // The cast assumes the locator returns an MDirectoryAddress; any other result type
            // throws InvalidCastException.
            var fileName = new ASFileName(Path.Combine(((MDirectoryAddress)new MFuelStatisticsCsvLocator().ResolveLocation(MFuelStatisticsDefaultLocation.Create(account))).Path, Filename));
            var filePathSource = Path.Combine(templateDir, fileName.FileName);
            // The configuration file keeps the base name and takes the "csc" extension, so
            // "fuelstat.csv" becomes "fuelstat.csc".
            var filePathConfig = Path.Combine(configurationDir, Path.ChangeExtension(fileName.FileName, "csc"));

            // Only the column count is checked, so no aircraft repository is needed.
            var _mapper = CreateCsvMapping(null);

            ASCSVHelper.IntegrityCheck(fileName.Name, filePathConfig, filePathSource, _mapper);
        }
    }
}
