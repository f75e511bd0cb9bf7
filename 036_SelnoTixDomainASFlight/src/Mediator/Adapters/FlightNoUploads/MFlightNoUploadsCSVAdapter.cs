/*
 * Loads the list of flight no-upload rows from the semicolon-separated file NoUpload.csv in a
 * given directory and caches it. The constructor finds the user's aircraft repository, checks that
 * the file exists and subscribes to a file-changed reload strategy on the same path. GetNoUploads
 * reads and maps the file only when the cache is empty. When the reload strategy raises
 * DataChanged, the cache is cleared and the event is passed on, so the next GetNoUploads call
 * reads the file again.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightNoUpload;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Collections.Generic;


namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.FlightNoUploads
{
    public class MFlightNoUploadsCSVAdapter : IMFlightNoUploadsAdapter, IMUserDataAdapter
    {
        private readonly IAirportManager airportManagerInstance;
        /// <summary>
        /// Per instance, so each adapter's column 0 converter uses the repository of its own user.
        /// </summary>
        private readonly IMAircraftRepository m_AircraftRepo;
        private readonly ASFileName m_CsvPath;
        /// <summary>
        /// An empty list means "not loaded yet", so a file with no data rows is read again on every
        /// GetNoUploads call.
        /// </summary>
        private List<EFlightNoUpload> m_FlightNoUploadList;
        private const string m_Filename = "NoUpload.csv";

        public MFlightNoUploadsCSVAdapter(string dirPath, IUser user)
        {
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);
            m_AircraftRepo = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();

            m_FlightNoUploadList = new List<EFlightNoUpload>();


            // The directory and file name are joined with a backslash, so dirPath should not end
            // in a separator.
            m_CsvPath = new ASFileName(string.Format("{0}\\{1}", dirPath, m_Filename));

            // A missing file throws before the reload strategy is created, so a failed
            // construction leaves no subscription behind.
            if (!m_CsvPath.Exists)
            {
                throw new ASFlightException(string.Format("{0} not found, path was: {1}", m_Filename, m_CsvPath.Name), SeverityLevel.ERROR);
            }

            ReloadStrategy = new MFileChangedDataReloadStrategy(m_CsvPath);
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        #region IMFlightNoUploadsAdapter Members
        public IEnumerable<EFlightNoUpload> GetNoUploads()
        {
            // Loading is lazy: the mapping is built and the file parsed only while the cache is
            // empty, and after that the same list is returned.
            if (m_FlightNoUploadList.Count == 0)
            {
                CsvMapper<EFlightNoUpload> csvMapper = createCsvMapping();
                m_FlightNoUploadList = ASCSVHelper.readCsvFile<EFlightNoUpload>(m_CsvPath.Name, csvMapper, ';', false);
            }
            return m_FlightNoUploadList;
        }
        #endregion

        public event EventHandler DataChanged;

        protected virtual void OnDataChanged(EventArgs e)
        {
            if (DataChanged != null)
            {
                DataChanged(this, e);
            }
        }

        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // The cache is cleared before subscribers are notified, so any of them that calls
            // GetNoUploads inside the handler gets a fresh read.
            m_FlightNoUploadList.Clear();

            OnDataChanged(new EventArgs());
        }

        /// <summary>
        /// Data reloader strategy
        /// </summary>
        public IMDataReloadStrategy ReloadStrategy { get; set; }

        /// <summary>
        /// Clean empties the cache and detaches from the reload strategy before cleaning it, so
        /// later file changes no longer reach this adapter's subscribers.
        /// </summary>
        public void Clean()
        {
            if (m_FlightNoUploadList != null)
                m_FlightNoUploadList.Clear();
            if (ReloadStrategy != null)
            {
                ReloadStrategy.DataChanged -= ReloadStrategy_DataChanged;
                ReloadStrategy.Clean();
            }
        }

        private CsvMapper<EFlightNoUpload> createCsvMapping()
        {
            CsvMapper<EFlightNoUpload> csvMapper = new CsvMapper<EFlightNoUpload>();
            // Column 0 gets a custom converter built on this instance's aircraft repository, so
            // aircraft types resolve against the owning user's fleet.
            csvMapper.SetMapping<IEnumerable<ASInterfaces.EntityInterfaces.IEAircraft>>(0, flightNoUpload => flightNoUpload.TypeOfAircraft);
            csvMapper.setConverter(0, GenericCSVConverters.GetTypeofAircraftConverter(m_AircraftRepo));
            csvMapper.SetMapping<string>(1, flightNoUpload => flightNoUpload.FlightNumber);
            csvMapper.SetMapping<string>(2, flightNoUpload => flightNoUpload.TailNumber);
            csvMapper.SetMapping<string>(3, flightNoUpload => flightNoUpload.DepartureAirportIdentifier);
            csvMapper.SetMapping<string>(4, flightNoUpload => flightNoUpload.DestinationAirportIdentifier);
            // Columns 5 to 7 need the helper's week-day and date converters because they do not
            // map to plain strings.
            csvMapper.SetMapping<List<DayOfWeek>>(5, flightNoUpload => flightNoUpload.WeekDays);
            csvMapper.setConverter(5, ASCSVHelper.WeekDaysConverter);
            csvMapper.SetMapping<DateTime?>(6, flightNoUpload => flightNoUpload.FromDate);
            csvMapper.setConverter(6, ASCSVHelper.DateTimeConverter);
            csvMapper.SetMapping<DateTime?>(7, flightNoUpload => flightNoUpload.ToDate);
            csvMapper.setConverter(7, ASCSVHelper.DateTimeConverter);

            return csvMapper;
        }

    }
}
