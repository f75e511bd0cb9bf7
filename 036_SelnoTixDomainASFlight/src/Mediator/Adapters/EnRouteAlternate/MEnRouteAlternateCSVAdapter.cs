/*
 * Loads en-route alternate rules from eraalt.csv, turning space-separated ICAO codes into airport
 * objects through the airport manager and aircraft types through the user's aircraft repository.
 * The constructor fails fast if the file is absent, then wires a file-change reload strategy.
 * GetEnRouteAlternates builds the column mapping and checks it has 10 columns. It reads the file
 * only while the cache is null and returns just the rows that have an airport list. A reload
 * notification sets the cache back to null and re-raises DataChanged, so the next call reads the
 * file again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Entity.EnRouteAlternate;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Foundation.PelroVo.Exceptions;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.EnRouteAlternate
{
    public class MEnRouteAlternateCSVAdapter : IMEnRouteAlternateAdapter, IMUserDataAdapter
    {
        private ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(MEnRouteAlternateCSVAdapter));
        private IMAircraftRepository aircraftRepo;
        private ASFileName csvPath;
        private readonly String m_Filename = "eraalt.csv";
        /// <summary>
        /// Null means "not loaded". An empty file is still read only once, because the reader's
        /// result is non-null even with no rows.
        /// </summary>
        private IEnumerable<EEnRouteAlternate> m_alternates;
        private readonly IAirportManager airportManagerInstance;

        public MEnRouteAlternateCSVAdapter(string dirPath, IUser user)
        {
            // This airport manager is captured by the converter lambda in createCsvMapping, so
            // every ICAO lookup goes through the instance made with the construction-time UTC
            // timestamp.
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);
            aircraftRepo = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
            csvPath = new ASFileName($@"{dirPath}\{m_Filename}");

            // The file's existence is checked only here. Deleting the file later is not detected
            // by this check.
            if (!csvPath.Exists)
            {
                throw new MEnRouteAlternateDataNotFoundException($"Data not found at path: {csvPath.Name}");
            }

            ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
            ReloadStrategy.DataChanged += reloadStrategy_DataChanged;
        }


        public IEnumerable<EEnRouteAlternate> GetEnRouteAlternates()
        {
            try
            {
                // The mapping is rebuilt and the header count checked on every call, even when
                // rows are already cached.
                var csvMapper = createCsvMapping();

                int headersLength = csvMapper.GetHeaders().Length;
                if (headersLength != 10)
                {
                    throw new System.Exception(String.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'",
                        m_Filename, headersLength, 10));
                }

                // The file is parsed only on the first call or after a reload notification has
                // reset the cache to null.
                if (m_alternates == null)
                {
                    m_alternates = ASCSVHelper.readCsvFile(csvPath.Name, csvMapper);
                }

                // Where is deferred, so the null filter runs again on each enumeration of the
                // returned sequence over the same cached rows.
                return m_alternates.Where(stdAlt => stdAlt.AlternateAirports != null);
            }
            catch (PelroVoException e)
            {
                // Only PelroVoException is wrapped. The column-count exception above and any other
                // exception pass out unchanged.
                throw new MEnRouteAlternateInvalidCsvDataException($"Error occurred while loading EnRoute alternates from: {csvPath}", e);
            }
        }

        private CsvMapper<EEnRouteAlternate> createCsvMapping()
        {
            // The parse direction upper-cases the cell, splits it on single spaces and looks up
            // each code. For example, "kjfk egll" gives lookups for "KJFK" and "EGLL". Codes the
            // manager cannot resolve are logged and skipped, so the list may be shorter than the
            // cell. A blank cell gives an empty list, not null. Doubled spaces yield empty entries
            // that are passed to the lookup as they are.
            var airportConverter = new MGenericConverter<List<NavigationDatabase.Interfaces.IAirport>>(
                str =>
                {
                    List<NavigationDatabase.Interfaces.IAirport> airports = new List<NavigationDatabase.Interfaces.IAirport>();
                    if (!string.IsNullOrWhiteSpace(str))
                    {
                        foreach (string icao in str.ToUpperInvariant().Split(' '))
                        {
                            NavigationDatabase.Interfaces.IAirport airport = airportManagerInstance.GetAirportByICAO(icao);

                            if (airport != null)
                            {
                                airports.Add(airport);
                            }
                            else
                            {
                                m_logger.Warning("Unable to find enroute alternate with ICAO: " + icao);
                            }
                        }
                    }

                    return airports;
                },
                airports =>
                {
                    // The write direction joins identifiers, each followed by a space, so two
                    // airports give "KJFK EGLL " with a trailing space.
                    string aptStr = "";
                    foreach (var TmpAirport in airports)
                    {
                        aptStr += TmpAirport.Identifier + " ";
                    }

                    return aptStr;
                }
            );

            var csvMapper = new CsvMapper<EEnRouteAlternate>();
            csvMapper.SetMapping(0, stdAlt => stdAlt.AlternateAirports);
            csvMapper.setConverter(0, airportConverter);
            csvMapper.SetMapping(1, stdAlt => stdAlt.IsActive);
            csvMapper.setConverter(1, ASCSVHelper.BooleanConverter);
            csvMapper.SetMapping(2, stdAlt => stdAlt.TypeOfAircraft);
            // The aircraft type column is resolved against the aircraft repository fetched in the
            // constructor for this user.
            csvMapper.setConverter(2, GenericCSVConverters.GetTypeofAircraftConverter(aircraftRepo));
            csvMapper.SetMapping(3, stdAlt => stdAlt.FltNumber);
            csvMapper.SetMapping(4, stdAlt => stdAlt.Weekdays);
            csvMapper.setConverter(4, ASCSVHelper.WeekDaysConverter);
            csvMapper.SetMapping(5, stdAlt => stdAlt.FromDate);
            csvMapper.setConverter(5, ASCSVHelper.DateTimeConverter);
            csvMapper.SetMapping(6, stdAlt => stdAlt.ToDate);
            csvMapper.setConverter(6, ASCSVHelper.DateTimeConverter);
            csvMapper.SetMapping(7, stdAlt => stdAlt.FromTime);
            // The time-of-day columns use the military time converter, while the date columns 5
            // and 6 use the date-time converter.
            csvMapper.setConverter(7, ASCSVHelper.MilitaryTimeConverter);
            csvMapper.SetMapping(8, stdAlt => stdAlt.ToTime);
            csvMapper.setConverter(8, ASCSVHelper.MilitaryTimeConverter);
            // 9 = Comments
            csvMapper.SetMapping(9, stdAlt => stdAlt.Comments);
            return csvMapper;
        }

        public event EventHandler DataChanged;

        protected virtual void OnDataChanged(EventArgs e)
        {
            if (DataChanged != null)
            {
                DataChanged(this, e);
            }
        }

        private void reloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // Resetting the cache to null, rather than clearing it, is what triggers a fresh read
            // in GetEnRouteAlternates.
            m_alternates = null;
            OnDataChanged(new EventArgs());
        }

        public void Clean()
        {
            throw new NotImplementedException();
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }
    }

    /// <summary>
    /// Wraps data errors with FatalError severity and keeps the inner exception as the cause.
    /// </summary>
    public class MEnRouteAlternateInvalidDataException : ASFlightException
    {
        public MEnRouteAlternateInvalidDataException(String msg, Exception innerEx) : base(msg, innerEx,
            SeverityLevel.FatalError)
        {
        }
    }

    /// <summary>
    /// Raised by the constructor when eraalt.csv is missing. It always carries FatalError severity.
    /// </summary>
    public class MEnRouteAlternateDataNotFoundException : ASFlightException
    {
        public MEnRouteAlternateDataNotFoundException(String msg, Exception innerEx) : base(msg, innerEx,
            SeverityLevel.FatalError)
        {
        }

        public MEnRouteAlternateDataNotFoundException(String msg) : base(msg, SeverityLevel.FatalError)
        {
        }
    }
}
