/*
 * Loads MEL entries from a semicolon-separated mel.csv file in a given directory and keeps them in
 * a list until the file changes. The constructor builds the path, only logs a warning when the
 * file is missing, and subscribes to a file-change reload strategy. When that strategy fires, the
 * list is cleared and DataChanged is raised to this adapter's subscribers. GetMels then parses the
 * file again on its next call, using a fixed 27-column mapping with converters for flags, lists
 * and nullable numbers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity.Mel;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.Mel;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASFlight.Entity;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.Mel {
    public class MMelCsvAdapter : IMMelAdapter, IMUserDataAdapter {

        private static ASLog Log = ASLogManager.Instance.GetLogger(typeof(MMelCsvAdapter));
        private readonly ASFileName csvPath;

        /// <summary>
        /// Static, so it is shared by all instances, and each constructor call assigns it again.
        /// </summary>
        private static IMAircraftRepository aircraftRepo;
        /// <summary>
        /// Cached entries; an empty list means "not loaded", so a file with no data rows is parsed
        /// again on every GetMels call.
        /// </summary>
        private List<IEMel> melList;
        private const string Filename = "mel.csv";


        public MMelCsvAdapter(string dirPath, global::ASInterfaces.UserInterfaces.IUser user) {
            aircraftRepo = EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
            melList = new List<IEMel>();
            // Joined with a backslash, so a dirPath of "data" gives "data\mel.csv".
            csvPath = new ASFileName(string.Format("{0}\\{1}", dirPath, Filename));

            // A missing file is only logged; GetMels then returns the empty list without reading.
            if (!csvPath.Exists) {
                Log.Warning(string.Format("{0} not found, path was: {1}", Filename, csvPath.Name));
            }

            ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
            // Links cache invalidation to changes of the file at csvPath.
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }
        public event EventHandler DataChanged;

        /// <summary>
        /// Raises DataChanged with this adapter as sender; it does nothing when there are no
        /// subscribers.
        /// </summary>
        protected virtual void OnDataChanged(EventArgs e) {
            if (DataChanged != null)
                DataChanged(this, e);
        }

        void ReloadStrategy_DataChanged(object sender, EventArgs e) {
            // Clearing the list forces the next GetMels call to parse the file again.
            melList.Clear();
            OnDataChanged(new EventArgs());
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }

        public void Clean() {
        }

        public IEnumerable<IEMel> GetMels() {
            // The file is parsed only when it exists and nothing is cached.
            if (csvPath.Exists && melList.Count == 0) {
                var _mapper = CreateCsvMapping();
                var mapLength = _mapper.GetHeaders().Length;
                // Checks that the mapping below still defines 27 columns; if a SetMapping call is
                // added or removed, every read fails here with a plain Exception.
                if (mapLength != 27) throw new Exception(string.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'", Filename, mapLength, 27));
                var mels = ASCSVHelper.readCsvFile<EMel>(csvPath.Name, _mapper, ';', false);

                // Replaces the cache with a new list typed as the interface.
                melList = mels.ToList<IEMel>();
            }
            return melList;
        }

        /// <summary>
        /// Column positions are fixed by index, from 0 to 26; columns without a setConverter call
        /// use the mapper's default conversion.
        /// </summary>
        private static CsvMapper<EMel> CreateCsvMapping() {
            var _mapper = new CsvMapper<EMel>();
            _mapper.SetMapping(0, mel => mel.MELItemNumber);
            _mapper.SetMapping(1, mel => mel.IsActive);
            // IsActive is the only column that uses the BooleanConverterYes variant; RVSM, MNPS,
            // ETOPS and AntiIce use BooleanConverter.
            _mapper.setConverter(1, ASCSVHelper.BooleanConverterYes);

            _mapper.SetMapping(2, mel => mel.TypeOfAircraftIcao);
            // Aircraft types and, at column 4, tail numbers are each parsed from one cell into a
            // list of strings.
            _mapper.setConverter(2, GenericCSVConverters.GetStringListConverter());

            _mapper.SetMapping(3, mel => mel.FlightNumber);

            _mapper.SetMapping(4, mel => mel.TailNumber);
            _mapper.setConverter(4, GenericCSVConverters.GetStringListConverter());

            _mapper.SetMapping(5, mel => mel.MaxFlightLevel);
            _mapper.SetMapping(6, mel => mel.MaxTakeOffMass);
            _mapper.SetMapping(7, mel => mel.MaxLandingMass);
            _mapper.SetMapping(8, mel => mel.PaxLimit);
            _mapper.SetMapping(9, mel => mel.Airport);
            _mapper.SetMapping(10, mel => mel.ATCEquip10a);
            _mapper.SetMapping(11, mel => mel.ATCEquip10b);
            _mapper.SetMapping(12, mel => mel.RVSM);
            _mapper.setConverter(12, ASCSVHelper.BooleanConverter);

            _mapper.SetMapping(13, mel => mel.MNPS);
            _mapper.setConverter(13, ASCSVHelper.BooleanConverter);

            _mapper.SetMapping(14, mel => mel.ETOPS);
            _mapper.setConverter(14, ASCSVHelper.BooleanConverter);
            _mapper.SetMapping(15, mel => mel.ETOPSMin);
            _mapper.SetMapping(16, mel => mel.AddFuelDev);
            _mapper.setConverter(16, ASCSVHelper.NullableIntConverter());
            // The NotInUse columns (17 to 19 and 21 to 23) are mapped so that later indices line
            // up with the file and the total stays at 27.
            _mapper.SetMapping(17, mel => mel.NotInUse17);
            _mapper.SetMapping(18, mel => mel.NotInUse18);
            _mapper.SetMapping(19, mel => mel.NotInUse19);
            _mapper.SetMapping(20, mel => mel.SpeedDev);
            _mapper.setConverter(20, ASCSVHelper.NullableIntConverter());
            _mapper.SetMapping(21, mel => mel.NotInUse21);
            _mapper.SetMapping(22, mel => mel.NotInUse22);
            _mapper.SetMapping(23, mel => mel.NotInUse23);
            _mapper.SetMapping(24, mel => mel.AntiIce);
            _mapper.setConverter(24, ASCSVHelper.BooleanConverter);
            _mapper.SetMapping(25, mel => mel.Remarks);
            _mapper.SetMapping(26, mel => mel.Description);
            return _mapper;
        }
    }
}
