/*
 * Reads standard via and not-via rules from the semicolon-separated file "stdvianotvia.csv" and
 * caches them as EViaNotVia entities. Each rule pairs lists of departure and destination airports
 * with lists of point identifiers to route via or to avoid. The file must exist at construction.
 * Parsing happens on the first GetStandardViaNotVia call, and the result is kept until Clean
 * resets it. File changes only raise DataChanged and leave the cache as it is.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.Entity.FlightViaNotVia;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.SIDSTARAvailability;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.Configurations.Entity.Settings.CSVAdapterSettings;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Foundation.PelroVo.Exceptions;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.ViaNotVia
{
    public class MViaNotViaCSVAdapter : IMViaNotViaAdapter, IMUserDataAdapter
    {
        private IAirportManager airportManagerInstance;
        private ASFileName csvPath;
        private const string m_Filename = "stdvianotvia.csv";
        /// <summary>
        /// Null means not loaded, so an empty parse result is still cached and not read again.
        /// </summary>
        private IEnumerable<EViaNotVia> m_ViaNotViaList;
        private ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(MViaNotViaCSVAdapter));

        public MViaNotViaCSVAdapter(string dirPath, IUser user)
        {
            // Airport lookups are bound to the time of construction and to the given user.
            airportManagerInstance = Airport.AirportManager.GetInstance(DateTime.UtcNow, user);

            csvPath = new ASFileName(string.Format("{0}\\{1}", dirPath, m_Filename));

            if (!csvPath.Exists)
            {
                // Missing data raises its own exception type, so callers can tell it apart from
                // malformed data.
                throw new MViaNotViaDataNotFoundException(string.Format("Data not found at path: {0}", csvPath.Name));
            }

            ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        public IEnumerable<EViaNotVia> GetStandardViaNotVia()
        {
            try
            {
                // Loads only when the cache has been reset, on the first call or after Clean.
                if (m_ViaNotViaList == null)
                {
                    var csvMap = createCsvMapping();

                    // Must equal the four columns mapped in createCsvMapping.
                    var mappedColumns = csvMap.GetHeaders().Length;

                    const int expectedColumns = 4;

                    if (mappedColumns != expectedColumns)
                    {
                        throw new Exception(string.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'",
                            m_Filename, mappedColumns, expectedColumns));
                    }

                    var eViaNotViaList = ASCSVHelper.readCsvFile<EViaNotVia>(csvPath.Name, csvMap, ';', false);

                    m_ViaNotViaList = eViaNotViaList;
                }

                return m_ViaNotViaList;
            }
            catch (PelroVoException csvUtilityException)
            {
                throw new MViaNotViaInvalidCsvDataException(
                    $"Error occurred while loading standard via/not via data from: {csvPath}", csvUtilityException);
            }
        }

        private CsvMapper<EViaNotVia> createCsvMapping()
        {
            var mapper = new CsvMapper<EViaNotVia>();

            mapper.SetMapping(0, ssa => ssa.DepartureAirportIdentifiers);
            // Both airport columns use the same converter, which resolves identifiers through the
            // airport manager.
            mapper.setConverter(0,
                GenericCSVConverters.GetAirportIdentifierListConverter(airportManagerInstance, true));

            mapper.SetMapping(1, ssa => ssa.DestinationAirportIdentifiers);
            mapper.setConverter(1,
                GenericCSVConverters.GetAirportIdentifierListConverter(airportManagerInstance, true));

            mapper.SetMapping(2, ssa => ssa.ViaPointIdentifiers);
            // Via and not-via cells become plain string lists of point identifiers.
            mapper.setConverter(2, GenericCSVConverters.GetStringListConverter());

            mapper.SetMapping(3, ssa => ssa.NotViaPointIdentifiers);
            mapper.setConverter(3, GenericCSVConverters.GetStringListConverter());

            return mapper;
        }

        public event EventHandler DataChanged;

        protected virtual void OnDataChanged(EventArgs e)
        {
            if (DataChanged != null)
            {
                DataChanged(this, e);
            }
        }

        /// <summary>
        /// Forwards the file-change notification only; the cached list stays until Clean sets it to
        /// null.
        /// </summary>
        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            OnDataChanged(new EventArgs());
        }

        public void Clean()
        {
            // Resetting to null makes the next GetStandardViaNotVia call read the file again.
            m_ViaNotViaList = null;
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }
    }
}
