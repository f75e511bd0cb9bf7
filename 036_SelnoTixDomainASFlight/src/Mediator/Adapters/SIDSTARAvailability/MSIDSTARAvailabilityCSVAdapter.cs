/*
 * Loads SID/STAR availability rows from sidstaravlb.csv in a given directory and caches them until
 * the file changes. The constructor gets the user's airport manager and aircraft repository, which
 * the column converters use to turn cells into airport and aircraft objects. It then checks that
 * the file exists and subscribes to a file-change reload strategy. GetSIDSTARAvailability reads
 * the file on its first call, while a change notification drops the cache and raises DataChanged
 * so listeners can query again. The classes after the adapter are flight exceptions for SID/STAR
 * and via/not-via data.
 */
using ASConfiguration;
using SelnoTix.Domain.ASFlight.Entity.FlightSIDSTARAvailability;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Domain.Airport;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Foundation.PelroVo.Exceptions;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.SIDSTARAvailability
{
    public class MSIDSTARAvailabilityCSVAdapter : IMSIDSTARAvailabilityAdapter, IMUserDataAdapter
    {
        #region Private field

        /// <summary>
        /// The constructor joins this name to dirPath with a backslash, so a directory "dir" gives
        /// "dir\sidstaravlb.csv".
        /// </summary>
        private string m_Filename = "sidstaravlb.csv";

        private IMAircraftRepository aircraftRepo;


        private ASFileName csvPath;
        /// <summary>
        /// Cache of parsed rows; null means not loaded yet or dropped after a change, and the next
        /// GetSIDSTARAvailability call reads the file again.
        /// </summary>
        private IEnumerable<ESIDSTARAvailability> m_SIDSTARAvailabilityList;
        private IAirportManager airportManagerInstance;
        #endregion

        #region Constructors
        public MSIDSTARAvailabilityCSVAdapter(string dirPath, global::ASInterfaces.UserInterfaces.IUser user)
        {
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);
            aircraftRepo = EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
            csvPath = new ASFileName(string.Format("{0}\\{1}", dirPath, m_Filename));
            if (!csvPath.Exists)
            {
                // This is thrown before any reload strategy is created, so a missing file leaves
                // no change subscription behind.
                throw new MSIDSTARAvailabilityDataNotFoundException(string.Format(
                        "Data not found at path: {0}", csvPath.Name));
            }
            ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
            // Clean removes this handler again; until then the strategy holds a reference to this
            // adapter through the event.
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }
        #endregion

        #region Private methods
        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // Setting the field to null, rather than clearing a list, leaves results already
            // handed out unchanged, and the next GetSIDSTARAvailability call reads the file again.
            m_SIDSTARAvailabilityList = null;
            OnDataChanged(new EventArgs());
        }
        #endregion

        #region Protected methods
        public event EventHandler DataChanged;

        protected virtual void OnDataChanged(EventArgs e)
        {
            if (DataChanged != null)
            {
                DataChanged(this, e);
            }
        }
        #endregion

        #region Public Members
        public IEnumerable<ESIDSTARAvailability> GetSIDSTARAvailability()
        {
            try
            {
                if (m_SIDSTARAvailabilityList == null)
                {
                    CsvMapper<ESIDSTARAvailability> mapper = createCsvMapping();
                    int mapped = mapper.GetHeaders().Length;
                    // createCsvMapping maps columns 0 through 10, so the count is 11; a mismatch
                    // means the mapping and this constant disagree, and nothing is read.
                    int expected = 11;
                    if (mapped != expected)
                    {
                        // A plain Exception is not a PelroVoException, so it passes the catch
                        // below without being wrapped.
                        throw new Exception(string.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'", m_Filename, mapped, expected));
                    }
                    m_SIDSTARAvailabilityList = ASCSVHelper.readCsvFile<ESIDSTARAvailability>(csvPath.Name, mapper);
                }
                return m_SIDSTARAvailabilityList;
            }
            catch (PelroVoException e)
            {
                throw new MSIDSTARAvailabilityInvalidCsvDataException(string.Format("Error occurred while loading SID/STAR availability data from: {0}", csvPath), e);
            }
        }

        #endregion

        /// <summary>
        /// Builds the column-index-to-property mapping for all 11 columns; columns given no
        /// setConverter call are left to CsvMapper's own handling of their property type.
        /// </summary>
        private CsvMapper<ESIDSTARAvailability> createCsvMapping()
        {
            // A blank or whitespace aircraft cell gives null; any other value is upper-cased
            // before lookup, so "b738" and "B738" find the same aircraft. Writing back uses the
            // aircraft's Name.
            MGenericConverter<ASInterfaces.EntityInterfaces.IEAircraft> aircraftConv = new MGenericConverter<ASInterfaces.EntityInterfaces.IEAircraft>(str => {
                ASInterfaces.EntityInterfaces.IEAircraft ret = null;
                if (!string.IsNullOrWhiteSpace(str))
                {
                    ret = aircraftRepo.GetAircraft(str.ToUpperInvariant());
                }
                return ret;
            }, aircraft => {
                return aircraft.Name;
            });

            CsvMapper<ESIDSTARAvailability> mapper = new CsvMapper<ESIDSTARAvailability>();
            mapper.SetMapping<ASInterfaces.EntityInterfaces.IEAircraft>(0, ssa => ssa.TypeOfAircraft);
            mapper.setConverter(0, aircraftConv);

            // Columns 1 and 5 each get a separate airport converter, both built on the same user's
            // airport manager.
            mapper.SetMapping<IAirport>(1, ssa => ssa.Airport);
            mapper.setConverter(1, GenericCSVConverters.GetAirportConverter(airportManagerInstance));

            mapper.SetMapping<string>(2, ssa => ssa.ProcedureIdent);

            mapper.SetMapping<string>(3, ssa => ssa.PointId);

            mapper.SetMapping<bool>(4, ssa => ssa.IsAvailable);
            mapper.setConverter(4, ASCSVHelper.BooleanConverter);

            mapper.SetMapping<IAirport>(5, ssa => ssa.FromToAirport);
            mapper.setConverter(5, GenericCSVConverters.GetAirportConverter(airportManagerInstance));

            mapper.SetMapping<string>(6, ssa => ssa.Runway);

            mapper.SetMapping<List<DayOfWeek>>(7, ssa => ssa.Weekdays);
            mapper.setConverter(7, ASCSVHelper.WeekDaysConverter);

            mapper.SetMapping<DateTime?>(8, ssa => ssa.FromTime);
            mapper.setConverter(8, ASCSVHelper.DateTimeConverter);

            mapper.SetMapping<DateTime?>(9, ssa => ssa.ToTime);
            mapper.setConverter(9, ASCSVHelper.DateTimeConverter);

            mapper.SetMapping<string>(10, ssa => ssa.Remarks);
            
            return mapper;
        }



        /// <summary>
        /// Unsubscribes before cleaning the strategy and drops the cache; a later
        /// GetSIDSTARAvailability call still reads the file, but no further change notifications
        /// arrive.
        /// </summary>
        public void Clean()
        {
            if (ReloadStrategy != null)
            {
                ReloadStrategy.DataChanged -= ReloadStrategy_DataChanged;
                ReloadStrategy.Clean();
            }
            m_SIDSTARAvailabilityList = null;
        }

        public ASInterfaces.ManagerInterfaces.DataReload.IMDataReloadStrategy ReloadStrategy { set; get; }
    }

    /// <summary>
    /// Every exception class below passes SeverityLevel.CRITICAL to ASFlightException.
    /// </summary>
    public class MSIDSTARAvailabilityInvalidDataException : ASFlightException
    {
        public MSIDSTARAvailabilityInvalidDataException(string msg, Exception innerEx) : base(msg, innerEx,  SeverityLevel.CRITICAL)
        {

        }
    }

    public class MSIDSTARAvailabilityDataNotFoundException : ASFlightException
    {
        public MSIDSTARAvailabilityDataNotFoundException(string msg, Exception innerEx) : base(msg, innerEx, SeverityLevel.CRITICAL)
        {

        }

        public MSIDSTARAvailabilityDataNotFoundException(string msg) : base(msg, SeverityLevel.CRITICAL)
        { }
    }

    public class MViaNotViaInvalidDataException : ASFlightException
    {
        public MViaNotViaInvalidDataException(string msg, Exception innerEx) : base(msg, innerEx, SeverityLevel.CRITICAL)
        {

        }
    }

    public class MViaNotViaDataNotFoundException : ASFlightException
    {
        public MViaNotViaDataNotFoundException(string msg, Exception innerEx) : base(msg, innerEx, SeverityLevel.CRITICAL)
        {

        }

        public MViaNotViaDataNotFoundException(string msg) : base(msg, SeverityLevel.CRITICAL)
        { }
    }
}
