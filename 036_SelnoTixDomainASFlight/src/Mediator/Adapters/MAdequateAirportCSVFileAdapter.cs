/*
 * Loads adequate-airport records from "adequate.csv" in a given directory and keeps them in an
 * in-memory list. The constructor resolves the airport manager and aircraft repository for the
 * user and builds the file path. If the file is absent it either throws, when the file is
 * mandatory, or stops without a reload strategy. GetAdequateAirports reads the file lazily through
 * a twelve-column mapping and caches the rows. When the file-change reload strategy raises
 * DataChanged, the cache is cleared and the event is forwarded, so the next call reads the file
 * again. Clean detaches from the strategy and releases the cached data.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightAdequateAirport;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;
using ASInterfaces.UserInterfaces;
using ASConfiguration;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters
{
    public class MAdequateAirportCSVFileAdapter : IMAdequateAirportAdapter, IMUserDataAdapter
    {
        private readonly IAirportManager airportManagerInstance;
        private readonly IMAircraftRepository m_AircraftRepo;

        const string m_Filename = "adequate.csv";
        readonly ASFileName m_CSVPath;

        private List<EAdequateAirport> m_AdequateAirports;
        private bool m_IsFileMandatory;

        /// <summary>
        /// isFileMandatory decides whether a missing file throws or is tolerated. It is read only
        /// here.
        /// </summary>
        public MAdequateAirportCSVFileAdapter(string dirPath, IUser user, bool isFileMandatory = false)
        {
            // The airport manager is taken for the current UTC time. The CSV converters use it to
            // resolve airport identifiers.
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);
            m_AircraftRepo = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
            m_AdequateAirports = new List<EAdequateAirport>();
            m_IsFileMandatory = isFileMandatory;

            m_CSVPath = new ASFileName(string.Format("{0}\\{1}", dirPath, m_Filename));

            if (!m_CSVPath.Exists)
            {
                if (m_IsFileMandatory)
                {
                    throw new Domain.ASFlight.ASFlightException(
                        string.Format("{0} not found, path was: {1}", m_Filename, m_CSVPath.Name));
                }
                else
                {
                    // Leaving early means ReloadStrategy stays null, so Clean must handle a null
                    // strategy.
                    return;
                }
            }

            ReloadStrategy = new MFileChangedDataReloadStrategy(m_CSVPath);
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        /// <summary>
        /// The cache is filled only while it is empty. If the file produces no usable rows, every
        /// call reads the file again.
        /// </summary>
        public IEnumerable<EAdequateAirport> GetAdequateAirports()
        {
            if (!m_CSVPath.Exists)
            {
                // A file absent at call time yields the cached list, which is empty unless the
                // file was read before it disappeared.
                return m_AdequateAirports;
            }
            if (m_AdequateAirports.Count == 0)
            {
                var mapper = createCsvMapping();
                var nrOfColumns = mapper.GetHeaders().Length;
                // The count comes from the mapping built in code, not from the file contents.
                if (nrOfColumns != 12)
                    throw new Exception($"'{m_Filename}' -  Missing columns - Mapped '{nrOfColumns}' - Expected '12'");
                
                // Rows are split on semicolons, and rows whose airport list converted to null are
                // dropped.
                m_AdequateAirports =
                    ASCSVHelper
                        .readCsvFile<EAdequateAirport>(m_CSVPath.Name, mapper, ';', false)
                        .Where(a => a.AdequateAirports != null)
                        .ToList();
            }

            return m_AdequateAirports;
        }

        /// <summary>
        /// Maps each CSV column index to an EAdequateAirport property, with a converter for typed
        /// values. Column 9, Comment, is stored without a converter.
        /// </summary>
        private CsvMapper<EAdequateAirport> createCsvMapping()
        {
            var mapper = new CsvMapper<EAdequateAirport>();

            mapper.SetMapping(0, e => e.AdequateAirports);
            mapper.setConverter(0, GenericCSVConverters.GetAirportListConverter(airportManagerInstance));

            mapper.SetMapping(1, e => e.Active);
            mapper.setConverter(1, ASCSVHelper.BooleanConverter);

            mapper.SetMapping(2, e => e.Weekdays);
            mapper.setConverter(2, ASCSVHelper.WeekDaysConverter);

            mapper.SetMapping(3, e => e.FromDate);
            mapper.setConverter(3, ASCSVHelper.DateTimeConverter);

            mapper.SetMapping(4, e => e.ToDate);
            mapper.setConverter(4, ASCSVHelper.DateTimeConverter);

            mapper.SetMapping(5, e => e.FromTime);
            mapper.setConverter(5, ASCSVHelper.MilitaryTimeConverter);

            mapper.SetMapping(6, e => e.ToTime);
            mapper.setConverter(6, ASCSVHelper.MilitaryTimeConverter);

            // Departure and destination columns use the wildcard-enabled identifier converter,
            // unlike column 0, which uses the airport list converter.
            mapper.SetMapping(7, e => e.DepartureAirportIdentifiers);
            mapper.setConverter(7, GenericCSVConverters.GetWildCardEnabledAirportIdentifierConverter(airportManagerInstance));

            mapper.SetMapping(8, e => e.DestinationAirportIdentifiers);
            mapper.setConverter(8, GenericCSVConverters.GetWildCardEnabledAirportIdentifierConverter(airportManagerInstance));

            mapper.SetMapping(9, e => e.Comment);

            mapper.SetMapping(10, e => e.IsDriftdown);
            mapper.setConverter(10, ASCSVHelper.BooleanDefaultFalseConverter);
            
            mapper.SetMapping(11, e => e.TypeOfAircrafts);
            mapper.setConverter(11, GenericCSVConverters.GetStringListConverter());
            
            return mapper;
        }

        public event EventHandler DataChanged;
        protected virtual void OnDataChanged(EventArgs e)
        {
            if (DataChanged != null)
                DataChanged(this, e);
        }
        /// <summary>
        /// Clearing the cache before raising the event means subscribers reading airports in their
        /// handler trigger a fresh read of the changed file.
        /// </summary>
        void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            m_AdequateAirports.Clear();
            OnDataChanged(new EventArgs());
        }

        /// <summary>
        /// The handler is removed before the strategy is cleaned, so no reload can refill the cache
        /// afterwards.
        /// </summary>
        public void Clean()
        {
            if (this.ReloadStrategy != null)
            {
                this.ReloadStrategy.DataChanged -= this.ReloadStrategy_DataChanged;
                this.ReloadStrategy.Clean();
            }
            if (m_AdequateAirports != null)
            {
                m_AdequateAirports.Clear();
            }
            m_AircraftRepo?.Clean();
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }
    }
}
