/*
 * Loads default aircraft configuration rows from a semicolon-separated acconfig.csv and caches
 * them until the reload strategy built on that file raises DataChanged. The constructor fails
 * early when the file is missing. LoadDefaultAircraftConfigurations reads the file through a
 * seventeen-column mapping when the cache is empty, then derives a numeric cruise profile id and
 * an interpolation flag from each row's text code. The reload handler only empties the cache and
 * forwards the event, and Clean detaches from the strategy and clears the list.
 */
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightDefaultAircraftConfiguration;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASGenericConverters;
using System;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.DefaultAircraftConfiguration
{
    public class MDefaultAircraftConfigurationCSVAdapter : IDefaultAircraftConfigurationAdapter, IMUserDataAdapter
    {
        /// <summary>
        /// Cache of parsed rows. Empty means not loaded, so a file with no data rows is read again
        /// on every call.
        /// </summary>
        private List<EDefaultAircraftConfiguration> m_DefaultAircraftConfigurationList;
        private readonly IAirportManager airportManagerInstance;

        private ASFileName m_CSVPath;
        private const string m_Filename = "acconfig.csv";

        public MDefaultAircraftConfigurationCSVAdapter(string dirPath, IUser user)
        {
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);

            // The path is joined with a backslash, and a missing file throws a high-severity
            // ASFlightException before the list and the reload strategy are set up.
            m_CSVPath = new ASFileName($"{dirPath}\\{m_Filename}");
            if (!m_CSVPath.Exists)
            {
                throw new ASFlightException($"{m_Filename} not found, path was: {m_CSVPath.Name}", SelnoTix.Utility.ASErrorHandling.SeverityLevel.HIGH);
            }

            m_DefaultAircraftConfigurationList = new List<EDefaultAircraftConfiguration>();

            ReloadStrategy = new MFileChangedDataReloadStrategy(m_CSVPath);
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        public event EventHandler DataChanged;

        /// <summary>
        /// Raises DataChanged with this adapter as sender, and derived classes can override it to
        /// add work.
        /// </summary>
        protected virtual void OnDataChanged(EventArgs e)
        {
            DataChanged?.Invoke(this, e);
        }

        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // Emptying rather than reloading makes the next LoadDefaultAircraftConfigurations call
            // read the file again.
            m_DefaultAircraftConfigurationList = new List<EDefaultAircraftConfiguration>();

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
            m_DefaultAircraftConfigurationList?.Clear();
        }

        /// <summary>
        /// Returns the cached list, parsing the file and post-processing the cruise profile codes
        /// only when the list is empty. Later calls return the same list object until a reload
        /// event or Clean empties it.
        /// </summary>
        public IEnumerable<EDefaultAircraftConfiguration> LoadDefaultAircraftConfigurations()
        {
            if (m_DefaultAircraftConfigurationList.Count == 0)
            {
                var mapping = createCsvMapping();
                // The mapping must declare all seventeen columns, indexes 0 to 16, or a plain
                // Exception reports both counts.
                if (mapping.GetHeaders().Length != 17)
                {
                    throw new Exception($"'{m_Filename}' -  Missing columns - Mapped '{mapping.GetHeaders().Length}' - Expected '{17}'");
                }
                m_DefaultAircraftConfigurationList = ASCSVHelper.readCsvFile<EDefaultAircraftConfiguration>(m_CSVPath.Name, mapping, ';', false);

                // x holds each successful parse and is only read inside the branch whose TryParse
                // returned true.
                int x;
                foreach (var item in m_DefaultAircraftConfigurationList)
                {
                    // Every row starts as non-interpolated, so a code that fails to parse leaves
                    // the flag false and CruiseProfileId at whatever the read set.
                    item.CruiseProfileWithInterpolated = false;
                    // The prefix is checked on the trimmed upper-case text, and Substring runs on
                    // the trimmed string too. Example: "CI12" gives id 12 with interpolation.
                    if (!string.IsNullOrEmpty(item.CruiseProfileIdString) && item.CruiseProfileIdString.Trim().ToUpper().StartsWith("CI"))
                    {
                        if (int.TryParse(item.CruiseProfileIdString.Trim().Substring(2), out x))
                        {
                            item.CruiseProfileWithInterpolated = true;
                            item.CruiseProfileId = x;
                        }
                    }
                    else if (!string.IsNullOrEmpty(item.CruiseProfileIdString) && item.CruiseProfileIdString.Trim().ToUpper().StartsWith("M"))
                    {
                        if (int.TryParse(item.CruiseProfileIdString.Trim().Substring(1), out x))
                        {
                            item.CruiseProfileWithInterpolated = true;
                            item.CruiseProfileId = x;
                        }
                    }
                    else if (!string.IsNullOrEmpty(item.CruiseProfileIdString) && int.TryParse(item.CruiseProfileIdString, out x))
                    {
                        item.CruiseProfileId = x;
                    }
                }
            }
            return m_DefaultAircraftConfigurationList;
        }

        private CsvMapper<EDefaultAircraftConfiguration> createCsvMapping()
        {
            var mapping = new CsvMapper<EDefaultAircraftConfiguration>();

            // Columns 0 and 16 are read as string lists, columns 2 and 3 go through the
            // wildcard-enabled airport identifier converter built on the airport manager, and
            // columns 9 and 11 are read as nullable doubles. Columns without a converter go
            // straight to their properties.
            mapping.SetMapping(0, aircraftConfiguration => aircraftConfiguration.TypeOfAircrafts);
            mapping.setConverter(0, GenericCSVConverters.GetStringListConverter());
            mapping.SetMapping(1, aircraftConfiguration => aircraftConfiguration.FlightNumber);
            mapping.SetMapping(2, aircraftConfiguration => aircraftConfiguration.DepartureAirportIdentifiers);
            mapping.setConverter(2, GenericCSVConverters.GetWildCardEnabledAirportIdentifierConverter(airportManagerInstance));
            mapping.SetMapping(3, aircraftConfiguration => aircraftConfiguration.DestinationAirportIdentifiers);
            mapping.setConverter(3, GenericCSVConverters.GetWildCardEnabledAirportIdentifierConverter(airportManagerInstance));
            mapping.SetMapping(4, aircraftConfiguration => aircraftConfiguration.DayOfWeeks);
            mapping.setConverter(4, ASCSVHelper.WeekDaysConverter);
            mapping.SetMapping(5, aircraftConfiguration => aircraftConfiguration.FromDate);
            mapping.setConverter(5, ASCSVHelper.DateTimeConverter);
            mapping.SetMapping(6, aircraftConfiguration => aircraftConfiguration.ToDate);
            // ToDate uses the end-of-date converter, while FromDate uses the plain date-time
            // converter.
            mapping.setConverter(6, ASCSVHelper.DateTimeEndOfDateConverter);
            mapping.SetMapping(7, aircraftConfiguration => aircraftConfiguration.AircraftConfigurationId);
            mapping.SetMapping(8, aircraftConfiguration => aircraftConfiguration.StandardPax);
            mapping.SetMapping(9, aircraftConfiguration => aircraftConfiguration.StandardCargo);
            mapping.setConverter(9, ASCSVHelper.NullableDoubleConverter());
            mapping.SetMapping(10, aircraftConfiguration => aircraftConfiguration.Route);
            mapping.SetMapping(11, aircraftConfiguration => aircraftConfiguration.StandardPayload);
            mapping.setConverter(11, ASCSVHelper.NullableDoubleConverter());
            mapping.SetMapping(12, aircraftConfiguration => aircraftConfiguration.FreeText);
            mapping.SetMapping(13, aircraftConfiguration => aircraftConfiguration.MTOM);
            mapping.SetMapping(14, aircraftConfiguration => aircraftConfiguration.MLM);
            mapping.SetMapping(15, aircraftConfiguration => aircraftConfiguration.CruiseProfileIdString);
            mapping.SetMapping(16, aircraftConfiguration => aircraftConfiguration.TailNumbers);
            mapping.setConverter(16, GenericCSVConverters.GetStringListConverter());
            return mapping;
        }
    }
}
