/*
 * Reads per-airport fuel prices from the semicolon-separated file fuel.csv and caches those rows
 * whose airport can be resolved. The constructor picks euro or dollar as the currency from the
 * user's configuration, checks that the file exists and subscribes to a file-changed reload
 * strategy. GetFuelPrices builds the column mapping, checks that the number of mapped columns is
 * as expected, parses the file and passes the rows through ValidateData. That step attaches an
 * airport to each row and drops rows without a valid airport. A DataChanged event from the
 * strategy clears the cache and is passed on to this adapter's own subscribers.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FuelPrice;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASUnits.Currency;
using System;
using System.Collections.Generic;
using System.Globalization;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelPrices
{
    public class MFuelPriceCSVAdapter : IMFuelPriceAdapter, IMUserDataAdapter
    {
        /// <summary>
        /// These are the positions of the columns in fuel.csv, used by createCsvMapping;
        /// NumberOfColumns has to match the number of columns mapped here.
        /// </summary>
        private enum EColumnIndex
        {
            AirportIcaoCode = 0,
            AirportIataCode = 1,
            Price = 2,
            FixUpliftCost = 3,
            FlightNumber = 4,
            DepartureAirportIdentifiers = 5
        }

        /// <summary>
        /// This value is compared with the number of mapped headers, not with the columns present
        /// in the file.
        /// </summary>
        private const int NumberOfColumns = 6;

        private IAirportManager airportManagerInstance;
        private IMAircraftRepository aircraftRepo;
        private string m_Filename = "fuel.csv";

        private ASFileName csvPath;
        private List<EFuelPrice> m_FuelPrices;
        /// <summary>
        /// The currency is fixed once in the constructor and used both to read and to write money
        /// values, so the two stay consistent.
        /// </summary>
        private ICurrencyUnit m_Currency;

        /// <summary>
        /// Create a new MFuelPriceCSVAdapter
        /// </summary>
        /// <param name="dirPath">Directory path leading to "fuel.csv"</param>
        /// <param name="user"></param>
        public MFuelPriceCSVAdapter(string dirPath, IUser user)
        {
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);

            aircraftRepo = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();

            m_FuelPrices = new List<EFuelPrice>();

            if (ConfigurationUtilities.ConfigurationHelper.GetConfiguration(user).StamData.UseEuroAsDefaultCurrency)
            {
                m_Currency = new Euro();
            }
            else
            {
                m_Currency = new Dollar();
            }

            // The directory and file name are joined with a backslash, and the file must exist or
            // the constructor throws ASFlightException.
            csvPath = new ASFileName(string.Format("{0}\\{1}", dirPath, m_Filename));

            if (!csvPath.Exists)
            {
                throw new ASFlightException(string.Format("{0} not found, path was: {1}", m_Filename, csvPath.Name), SeverityLevel.ERROR);
            }

            ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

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
            // The cache is cleared before notifying, so the next GetFuelPrices call reads the file
            // again.
            m_FuelPrices.Clear();

            OnDataChanged(new EventArgs());
        }

        /// <summary>
        /// Data reloader strategy
        /// </summary>
        public IMDataReloadStrategy ReloadStrategy { get; set; }

        /// <summary>
        /// Retrieves a list of fuel prices.
        /// </summary>
        /// <returns>An enumerable collection that contains objects of type EFuelPrice</returns>
        public IEnumerable<EFuelPrice> GetFuelPrices()
        {
            // An empty cache triggers a read, so a file whose rows all fail validation is read
            // again on every call.
            if (m_FuelPrices.Count == 0)
            {
                CsvMapper<EFuelPrice> csvMapper = createCsvMapping();
                // If the mapping and NumberOfColumns disagree, this throws a plain Exception
                // before any row is read.
                int numberOfMappedColumns = csvMapper.GetHeaders().Length;
                if (numberOfMappedColumns != NumberOfColumns)
                {
                    throw new Exception(String.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'", m_Filename, numberOfMappedColumns, NumberOfColumns));
                }

                m_FuelPrices = ValidateData(ASCSVHelper.readCsvFile<EFuelPrice>(csvPath.Name, csvMapper, ';', false));
            }
            return m_FuelPrices;

        }
        private CsvMapper<EFuelPrice> createCsvMapping()
        {
            // Commas and periods both become the current culture's decimal separator before
            // parsing, so "150,5" and "150.5" both parse as 150.5 in any culture.
            MGenericConverter<ASMoney> converter = new MGenericConverter<ASMoney>((str) =>
            {
                // A blank or unparseable cell gives null; the mapper below is set with
                // AllowOverwriteWithNullValues false.
                ASMoney money = null;
                if (!String.IsNullOrWhiteSpace(str))
                {
                    double moneyDouble;
                    if (double.TryParse(str.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                        .Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), out moneyDouble))
                    {
                        // The file stores prices in hundredths of the currency unit: 150.5 becomes
                        // 1.505 euro or dollar.
                        money = ASMoney.Create(m_Currency, moneyDouble / 100.0);
                    }
                }
                return money;
            }, (ASMoney money) =>
            {
                // The write direction reverses the read: 1.505 in m_Currency becomes "150.5" in
                // current-culture formatting.
                return (money.In(m_Currency) * 100).ToString(CultureInfo.CurrentCulture);
            });

            CsvMapper<EFuelPrice> csvMapper = new CsvMapper<EFuelPrice>()
            {
                AllowOverwriteWithNullValues = false
            };
            csvMapper.SetMapping<string>((int)EColumnIndex.AirportIcaoCode, fuelPrice => fuelPrice.AirportICAOCode);
            csvMapper.SetMapping<string>((int)EColumnIndex.AirportIataCode, fuelPrice => fuelPrice.AirportIATACode);
            csvMapper.SetMapping<ASMoney>((int)EColumnIndex.Price, fuelPrice => fuelPrice.Price);
            csvMapper.setConverter((int)EColumnIndex.Price, converter);
            csvMapper.SetMapping<ASMoney>((int)EColumnIndex.FixUpliftCost, fuelPrice => fuelPrice.FixUpliftCost);
            csvMapper.setConverter((int)EColumnIndex.FixUpliftCost, converter);
            csvMapper.SetMapping<string>((int)EColumnIndex.FlightNumber, fuelPrice => fuelPrice.FltNumber);
            csvMapper.SetMapping<List<string>>((int)EColumnIndex.DepartureAirportIdentifiers, fuelPrice => fuelPrice.DestinationAirportIdentifiers);
            // Column 5 goes through the wildcard-enabled airport identifier converter, which uses
            // the airport manager, into a string list.
            csvMapper.setConverter((int)EColumnIndex.DepartureAirportIdentifiers, GenericCSVConverters.GetWildCardEnabledAirportIdentifierConverter(airportManagerInstance));


            return csvMapper;
        }

        /// <summary>
        /// ValidateData keeps only rows that resolve to an airport and sets fuelPrice.Airport on
        /// each kept row; the rest are dropped without an error.
        /// </summary>
        private List<EFuelPrice> ValidateData(List<EFuelPrice> fuelPrices)
        {
            List<EFuelPrice> validEnumerableList = new List<EFuelPrice>();
            foreach (EFuelPrice fuelPrice in fuelPrices)
            {
                bool isCorrectIcao = true;
                bool isCorrectIata = true;
                NavigationDatabase.Interfaces.IAirport airport = null;

                // The ICAO lookup runs only for a four-character code, upper-cased; a code of any
                // other length is skipped rather than treated as wrong.
                if (!String.IsNullOrEmpty(fuelPrice.AirportICAOCode) && fuelPrice.AirportICAOCode.Length == 4)
                {
                    airport = airportManagerInstance.GetAirportByICAO(fuelPrice.AirportICAOCode.ToUpperInvariant());
                    if (airport == null)
                    {
                        isCorrectIcao = false;
                    }
                }

                // The IATA lookup runs only if ICAO gave no airport. For example, an unknown
                // four-character ICAO sets isCorrectIcao false, so even a resolvable IATA code
                // cannot save the row.
                if (airport == null && !String.IsNullOrEmpty(fuelPrice.AirportIATACode) && fuelPrice.AirportIATACode.Length == 3)
                {
                    airport = airportManagerInstance.GetAirportByIATA(fuelPrice.AirportIATACode.ToUpperInvariant());
                    if (airport == null)
                    {
                        isCorrectIata = false;
                    }
                }

                // A row needs a found airport and no failed lookup; with both codes empty or of
                // the wrong length, airport stays null and the row is dropped.
                if (airport != null && isCorrectIcao && isCorrectIata)
                {
                    fuelPrice.Airport = airport;
                    validEnumerableList.Add(fuelPrice);
                }
            }
            return validEnumerableList;
        }

        #region IMFuelPriceAdapter Members

        /// <summary>
        /// Clean also cleans the aircraft repository, empties the cache, then detaches from and
        /// cleans the reload strategy.
        /// </summary>
        public void Clean()
        {
            if (aircraftRepo != null)
                aircraftRepo.Clean();
            if (m_FuelPrices != null)
                m_FuelPrices.Clear();
            ReloadStrategy.DataChanged -= new EventHandler(ReloadStrategy_DataChanged);
            ReloadStrategy.Clean();
        }

        #endregion
    }
}
