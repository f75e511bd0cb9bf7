/*
 * Reads ATC callsign rows from a semicolon-separated callsign.csv in the given directory and
 * caches them until the reload strategy built on that file raises DataChanged. GetATCCallsigns
 * fills the cache on demand through a seven-column mapping that resolves the departure airport
 * through the airport manager. The reload handler empties the cache, sets the changed flag and
 * re-raises DataChanged. Clean detaches from the strategy.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Domain.ASFlight.Entity.FlightATCCallsign;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.Airport;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.ATCCallsign
{
    public class MATCCallsignCSVAdapter : IMATCCallsignAdapter, IMUserDataAdapter
    {
        private readonly IAirportManager airportManagerInstance;
        private readonly IMAircraftRepository m_AircraftRepo;
        private readonly ASFileName m_CSVPath;
        /// <summary>
        /// Cached rows. An empty list counts as not loaded, so GetATCCallsigns reads the file
        /// whenever the list is empty, including after Clean or a reload event, and a file with no
        /// rows is read again on every call.
        /// </summary>
        private List<EATCCallsign> m_ATCCallsign;
        private bool m_ATCCallsignDataChanged;
        private const string m_Filename = "callsign.csv";
        public event EventHandler DataChanged;

        public MATCCallsignCSVAdapter(string dirPath, global::ASInterfaces.UserInterfaces.IUser user)
        {
            // The airport manager and aircraft repository are resolved once, using the current UTC
            // time and the given user.
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);
            m_AircraftRepo = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
            m_ATCCallsign = new List<EATCCallsign>();
            m_ATCCallsignDataChanged = false;
            // The path is joined with a backslash, and a missing file throws a high-severity
            // ASFlightException before any reload strategy is attached.
            m_CSVPath = new ASFileName($"{dirPath}\\{m_Filename}");
            if (!m_CSVPath.Exists)
            {
                throw new ASFlightException($"{m_Filename} not found, path was: {m_CSVPath.Name}", SelnoTix.Utility.ASErrorHandling.SeverityLevel.HIGH);
            }

            ReloadStrategy = new MFileChangedDataReloadStrategy(m_CSVPath);
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        /// <summary>
        /// Raises the DataChanged event; can be overridden in order to do additional actions.
        /// </summary>
        protected virtual void OnDataChanged(EventArgs e)
        {
            DataChanged?.Invoke(this, e);
        }

        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // A new empty list replaces the cache instead of reloading it, so the next
            // GetATCCallsigns call reads the file again, while a list already handed out is left
            // as it was.
            m_ATCCallsign = new List<EATCCallsign>();
            m_ATCCallsignDataChanged = true;

            OnDataChanged(new EventArgs());
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }

        /// <summary>
        /// Detaches from the reload strategy, cleans it and drops the cached rows.
        /// </summary>
        public void Clean()
        {
            if (ReloadStrategy != null)
            {
                ReloadStrategy.DataChanged -= ReloadStrategy_DataChanged;
                ReloadStrategy.Clean();
            }
            m_ATCCallsign?.Clear();
        }

        /// <summary>
        /// This is set to true when the data is substantially changed and must be loaded again.
        /// </summary>
        public bool IsATCCallsignDataChanged
        {
            get
            {
                return this.m_ATCCallsignDataChanged;
            }
        }


        /// <summary>
        /// Returns the cached rows, reading the file with ';' as separator on first use or after
        /// the cache was emptied, and clears the changed flag once that read returns.
        /// </summary>
        public IEnumerable<EATCCallsign> GetATCCallsigns()
        {
            if (m_ATCCallsign.Count == 0)
            {
                var mapping = createCsvMapping();
                // The mapping must declare seven columns, one per property set in
                // createCsvMapping, or a plain Exception reports the mapped and expected counts.
                if (mapping.GetHeaders().Length != 7)
                {
                    throw new Exception($"'{m_Filename}' -  Missing columns - Mapped '{mapping.GetHeaders().Length}' - Expected '{7}'");
                }
                m_ATCCallsign = ASCSVHelper.readCsvFile<EATCCallsign>(m_CSVPath.Name, mapping, ';', false);

                m_ATCCallsignDataChanged = false;
            }
            return m_ATCCallsign;
        }

        private CsvMapper<EATCCallsign> createCsvMapping()
        {
            // Blank or whitespace cells become a null airport, and other cells are upper-cased and
            // looked up by ICAO code, so "abcd" is looked up as "ABCD". The reverse direction
            // writes the airport's Identifier.
            var airportConverter =
                new MGenericConverter<IAirport>(str =>
                {
                    IAirport airport = null;
                    if (!string.IsNullOrWhiteSpace(str))
                    {
                        airport = airportManagerInstance.GetAirportByICAO(str.ToUpperInvariant());
                    }
                    return airport;
                }, airport => airport.Identifier);

            var mapping = new CsvMapper<EATCCallsign>();
            mapping.SetMapping(0, callsign => callsign.CommercialFlightNumber);
            mapping.SetMapping(1, callsign => callsign.ATCCallsign);
            mapping.SetMapping(2, callsign => callsign.Weekdays);
            mapping.setConverter(2, ASCSVHelper.WeekDaysConverter);
            mapping.SetMapping(3, callsign => callsign.FromTime);
            mapping.setConverter(3, ASCSVHelper.DateTimeConverter);
            mapping.SetMapping(4, callsign => callsign.ToTime);
            mapping.setConverter(4, ASCSVHelper.DateTimeConverter);
            mapping.SetMapping(5, callsign => callsign.DepartureAirport);
            mapping.setConverter(5, airportConverter);
            mapping.SetMapping(6, callsign => callsign.InternalComment);
            return mapping;
        }
    }
}
