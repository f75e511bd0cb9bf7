/*
 * Loads standard alternate airport rules from a semicolon-separated file without header into
 * EStandardAlternate objects through an 11-column mapping. Airport codes are resolved through the
 * airport manager and aircraft types through the user's aircraft repository. The parsed sequence
 * is cached until the file-change reload strategy fires; it is then reset to null, DataChanged is
 * raised and the next call parses the file again. Rows without alternate airports are filtered out
 * of every result, and parse errors from the CSV helper surface as a critical invalid-data
 * exception.
 */
using SelnoTix.Domain.ASFlight.Entity.StandardAlternate;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Foundation.PelroVo;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.StandardAlternate
{
    public class MStandardAlternateCSVAdapter : IMStandardAlternateAdapter, IMUserDataAdapter
    {
        private global::ASInterfaces.ManagerInterfaces.IAirportManager airportManagerInstance;
        /// <summary>
        /// Used by the converter for column 3 to turn aircraft type text into aircraft values.
        /// </summary>
        private IMAircraftRepository aircraftRepo;

        private Utility.ASIoUtility.ASFileName csvPath;
        /// <summary>
        /// Null means not yet parsed or invalidated by a file change.
        /// </summary>
        private IEnumerable<EStandardAlternate> m_alternates;
        private ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(MStandardAlternateCSVAdapter));
        private string m_Filename = "stdalt.csv";

        /// <summary>
        /// Throws MStandardAlternateDataNotFoundException when the file is missing at construction
        /// time.
        /// </summary>
        public MStandardAlternateCSVAdapter(string dirPath, global::ASInterfaces.UserInterfaces.IUser user)
        {
            this.airportManagerInstance = Domain.Airport.AirportManager.GetInstance(DateTime.UtcNow, user);
            this.aircraftRepo = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();

            // Joins with a backslash, e.g. dirPath "D:\cfg" gives "D:\cfg\stdalt.csv".
            this.csvPath = new Utility.ASIoUtility.ASFileName(string.Format("{0}\\{1}", dirPath, m_Filename));
            if (!csvPath.Exists)
            {
                throw new MStandardAlternateDataNotFoundException(string.Format("Data not found at path: {0}", this.csvPath.Name));
            }

            this.ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
            this.ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        public IEnumerable<EStandardAlternate> GetStandardAlternates()
        {
            try
            {
                // The mapping is rebuilt on every call, even when the cached rows are returned.
                var mapping = createCsvMapping();

                int headerCount = mapping.GetHeaders().Length;
                // Checks that createCsvMapping defines all columns 0 to 10; this exception is not
                // wrapped by the catch below.
                if (headerCount != 11)
                {
                    throw new Exception(string.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'", m_Filename, headerCount, 11));
                }
                // The file is parsed on the first call and again after ReloadStrategy_DataChanged
                // resets m_alternates.
                if (m_alternates == null)
                {
                    // With no header row, the first line of the file is parsed as data.
                    m_alternates = ASCSVHelper.readCsvFile<EStandardAlternate>(this.csvPath.Name, mapping, delimiter: ';', hasHeader: false);
                }

                // Rows whose AlternateAirports is null are dropped, while rows with an empty list
                // are kept.
                return m_alternates.Where(stdAlt => stdAlt.AlternateAirports != null);
            }
            catch (Foundation.PelroVo.Exceptions.PelroVoException e)
            {
                // CSV helper errors are wrapped with the file path and the original exception as
                // the inner cause.
                throw new MStandardAlternateInvalidCsvDataException(string.Format("Error occurred while loading standard alternates from: {0}", this.csvPath), e);
            }
        }

        private CsvMapper<EStandardAlternate> createCsvMapping()
        {
            // Column 1 converter: "abcd efgh" is uppercased and split on single spaces into "ABCD"
            // and "EFGH", and each is looked up; unknown codes are logged and left out, and a
            // blank field gives an empty list.
            var _valueToSettlementConverter = new MGenericConverter<List<NavigationDatabase.Interfaces.IAirport>>(
                str =>
                {
                    List<NavigationDatabase.Interfaces.IAirport> list = new List<NavigationDatabase.Interfaces.IAirport>();
                    if (!String.IsNullOrWhiteSpace(str))
                    {
                        var splitted = str.ToUpperInvariant().Split(' ');
                        foreach (var test in splitted)
                        {
                            var airport = this.airportManagerInstance.GetAirportByICAO(test);
                            if (airport != null)
                            {
                                list.Add(airport);
                            }
                            else
                            {
                                m_logger.Warning("Unable to find standard alternate with ICAO: " + test);
                            }
                        }
                    }
                    return list;
                },
                airports =>
                {
                    string returnValue = "";
                    foreach (var airport in airports)
                    {
                        // The reverse conversion puts a space after every identifier, e.g. two
                        // airports A and B give "A B ".
                        returnValue = returnValue + airport.Identifier + " ";
                    }
                    return returnValue;
                });

            var csvMapping = new CsvMapper<EStandardAlternate>();
            // Column 0 is resolved to the destination airport with the shared airport converter.
            csvMapping.SetMapping(0, stdAlt => stdAlt.DestinationAirport);
            csvMapping.setConverter(0, GenericCSVConverters.GetAirportConverter(this.airportManagerInstance));

            csvMapping.SetMapping(1, stdAlt => stdAlt.AlternateAirports);
            csvMapping.setConverter(1, _valueToSettlementConverter);

            csvMapping.SetMapping(2, stdAlt => stdAlt.IsActive);
            csvMapping.setConverter(2, Foundation.PelroVo.ASCSVHelper.BooleanConverter);

            csvMapping.SetMapping(3, stdAlt => stdAlt.TypeOfAircraft);
            csvMapping.setConverter(3, GenericCSVConverters.GetTypeofAircraftConverter(this.aircraftRepo));

            // Columns 4 and 10 have no converter set and are mapped without conversion.
            csvMapping.SetMapping(4, stdAlt => stdAlt.FltNumber);

            csvMapping.SetMapping(5, stdAlt => stdAlt.Weekdays);
            csvMapping.setConverter(5, Foundation.PelroVo.ASCSVHelper.WeekDaysConverter);

            csvMapping.SetMapping(6, stdAlt => stdAlt.FromDate);
            csvMapping.setConverter(6, Foundation.PelroVo.ASCSVHelper.DateTimeConverter);

            csvMapping.SetMapping(7, stdAlt => stdAlt.ToDate);
            csvMapping.setConverter(7, Foundation.PelroVo.ASCSVHelper.DateTimeConverter);

            csvMapping.SetMapping(8, stdAlt => stdAlt.FromTime);
            csvMapping.setConverter(8, Foundation.PelroVo.ASCSVHelper.MilitaryTimeConverter);

            csvMapping.SetMapping(9, stdAlt => stdAlt.ToTime);
            csvMapping.setConverter(9, Foundation.PelroVo.ASCSVHelper.MilitaryTimeConverter);

            csvMapping.SetMapping(10, stdAlt => stdAlt.RouteToAlternate);

            return csvMapping;
        }

        public event EventHandler DataChanged;
        protected virtual void OnDataChanged(EventArgs e)
        {
            EventHandler handler = DataChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // Resetting to null forces a fresh parse on the next call; sequences returned earlier
            // keep the old rows.
            m_alternates = null;
            this.OnDataChanged(new EventArgs());
        }

        public void Clean()
        {
        }

        public ASInterfaces.ManagerInterfaces.DataReload.IMDataReloadStrategy ReloadStrategy { get; set; }
    }

    public class MStandardAlternateInvalidDataException : ASFlightException
    {
        public MStandardAlternateInvalidDataException(string msg, Exception innerEx)
            : base(msg, innerEx, SeverityLevel.Critical) { }
    }

    /// <summary>
    /// Thrown with only a message by the constructor when the file is missing.
    /// </summary>
    public class MStandardAlternateDataNotFoundException : ASFlightException
    {
        public MStandardAlternateDataNotFoundException(string msg, Exception innerEx)
            : base(msg, innerEx, SeverityLevel.Critical) { }
        public MStandardAlternateDataNotFoundException(string msg)
            : base(msg, SeverityLevel.Critical) { }
    }
}
