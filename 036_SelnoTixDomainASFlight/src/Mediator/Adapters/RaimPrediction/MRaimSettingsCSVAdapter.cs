/*
 * Reads per-aircraft RAIM settings from a semicolon-separated raim.csv file and keeps them in a
 * list until the file changes. Unlike a missing-file warning, the constructor throws a critical
 * ASFlightException when the file is absent. It then subscribes to a file-change reload strategy
 * that empties the cache and raises DataChanged. GetRaimSettings parses the file with a
 * five-column mapping whenever the cache is empty. The static IntegrityCheck uses the same
 * GetFilename and mapping to compare a template copy with a configuration copy.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity.FlightRaimSettings;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.RaimPrediction;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using System.IO;
using SelnoTix.Domain.ASFlight.Entity.Mel;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.RaimPrediction {
    public class MRaimSettingsCSVAdapter : IMRaimSettingsAdapter, IMUserDataAdapter {
        private ASFileName csvPath;
        private ASLog m_log = ASLogManager.Instance.GetLogger(typeof(MRaimSettingsCSVAdapter));
        /// <summary>
        /// Cache; an empty list means "not loaded", so a file with no rows is read on every
        /// GetRaimSettings call.
        /// </summary>
        private List<EAircraftRaimSettings> m_RaimSettings;
        private const string Filename = "raim.csv";

        public MRaimSettingsCSVAdapter(string dirPath) {
            m_RaimSettings = new List<EAircraftRaimSettings>();
            // GetFilename is shared with IntegrityCheck, so both build the file name in the same
            // way.
            csvPath = GetFilename(dirPath);

            if (!csvPath.Exists) {
                // The adapter cannot be constructed without the file, so later reads do not check
                // Exists.
                throw new ASFlightException(string.Format("{0} not found, path was: {1}", Filename, csvPath.Name), SeverityLevel.CRITICAL);
            }

            ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        public event EventHandler DataChanged;
        protected virtual void OnDataChanged(EventArgs e) {
            if (DataChanged != null)
                DataChanged(this, e);
        }

        void ReloadStrategy_DataChanged(object sender, EventArgs e) {
            // Emptying the cache forces the next GetRaimSettings call to read the file again.
            m_RaimSettings.Clear();
            OnDataChanged(new EventArgs());
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }

        public IEnumerable<EAircraftRaimSettings> GetRaimSettings() {
            if (m_RaimSettings.Count == 0) {
                // Builds a mapping only to count its columns; the read below builds a second,
                // identical one.
                var mapLength = createCsvMapping().GetHeaders().Length;
                // Fails with a plain Exception if the mapping no longer defines exactly five
                // columns.
                if (mapLength != 5) throw new Exception(string.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'", Filename, mapLength, 5));
                // The reader's result is stored directly as the new cache list.
                m_RaimSettings = ASCSVHelper.readCsvFile<EAircraftRaimSettings>(csvPath.Name, createCsvMapping(), ';', false);
            }
            return m_RaimSettings;
        }

        public static void IntegrityCheck(string templateDir, string configurationDir, global::ASInterfaces.UserInterfaces.IAccount account) {

            // The cast requires the locator to return an MDirectoryAddress; any other type throws
            // InvalidCastException.
            var fileName = GetFilename(((MDirectoryAddress)new MRaimSettingsLocator().ResolveLocation(MRaimSettingsDefaultLocation.Create(account))).Path);
            // Unlike the configuration path, the template path has an extra folder named after
            // PPSDataType.Default between templateDir and the file name.
            var filePathSource = Path.Combine(templateDir, PPSDataType.Default.ToString(), fileName.FileName);
            // The configuration copy has the same base name with the "csc" extension, so
            // "raim.csv" becomes "raim.csc".
            var filePathConfig = Path.Combine(configurationDir, Path.ChangeExtension(fileName.FileName, "csc"));

            var csvMapper = createCsvMapping();

            ASCSVHelper.IntegrityCheck(fileName.Name, filePathConfig, filePathSource, csvMapper);
        }

        /// <summary>
        /// The five columns map in order to aircraft name, receiver, algorithm, and two boolean
        /// flags parsed with BooleanConverter.
        /// </summary>
        private static CsvMapper<EAircraftRaimSettings> createCsvMapping() {
            var _mapper = new CsvMapper<EAircraftRaimSettings>();
            _mapper.SetMapping(0, rmk => rmk.AircraftName);
            _mapper.SetMapping(1, rmk => rmk.Receiver);
            _mapper.SetMapping(2, rmk => rmk.Algorithm);
            _mapper.SetMapping(3, rmk => rmk.SelectiveAvailability);
            _mapper.setConverter(3, ASCSVHelper.BooleanConverter);
            _mapper.SetMapping(4, rmk => rmk.BaroAided);
            _mapper.setConverter(4, ASCSVHelper.BooleanConverter);
            return _mapper;
        }

        /// <summary>
        /// Joins with a backslash, so a path of "data" gives "data\raim.csv".
        /// </summary>
        private static ASFileName GetFilename(string path) {
            return new ASFileName(string.Format("{0}\\{1}", path, Filename));
        }

        public void Clean() {
        }
    }
}
