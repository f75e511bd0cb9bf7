/*
 * Loads taxi entries from taxi.csv in a given directory and caches them in a list. When a
 * file-change reload strategy reports a change, the list is emptied and DataChanged is raised. The
 * static CreateCsvMapping defines 13 columns but gives the aircraft-type column no converter, so
 * GetTaxiItems and the static IntegrityCheck each attach one built from an aircraft repository
 * before use. IntegrityCheck needs no adapter instance: it finds the user's own taxi.csv and
 * passes it to ASCSVHelper.IntegrityCheck with a template path and a .csc path. Clean detaches
 * from the strategy and releases the repository and the cache.
 */
using ASConfiguration;
using SelnoTix.Domain.ASFlight.Entity.FlightTaxi;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Domain.Airport;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Collections.Generic;
using System.IO;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.Taxi
{
    public class MTaxiCSVAdapter : IMTaxiAdapter, IMUserDataAdapter
    {
        #region Private field

        /// <summary>
        /// These two belong to this adapter's user; the aircraft converter is set from aircraftRepo
        /// after CreateCsvMapping.
        /// </summary>
        private IAirportManager airportManagerInstance;

        private IMAircraftRepository aircraftRepo;
        private readonly ASFileName csvPath;
        private const string Filename = "taxi.csv";
        public event EventHandler DataChanged;
        /// <summary>
        /// An empty list means "not loaded"; the list starts empty and is cleared in place when the
        /// file changes and in Clean.
        /// </summary>
        private List<ETaxi> taxiList;
        #endregion

        #region Constructors
        public MTaxiCSVAdapter(string dirPath, global::ASInterfaces.UserInterfaces.IUser user)
        {
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);
            aircraftRepo = EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
            taxiList = new List<ETaxi>();
            csvPath = new ASFileName(string.Format("{0}\\{1}", dirPath, Filename));
            if (!csvPath.Exists)
            {
                // This is thrown before the reload strategy is created, so a missing file leaves
                // no subscription behind.
                throw new ASFlightException(string.Format("{0} not found, path was: {1}", Filename, csvPath.Name), SeverityLevel.CRITICAL);
            }
            ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }
        #endregion

        #region Protected methods
        protected virtual void OnDataChanged(EventArgs e)
        {
            if (DataChanged != null)
            {
                DataChanged(this, e);
            }
        }

        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // The list is cleared in place, so a list returned by an earlier GetTaxiItems call is
            // emptied too. The next call then reads the file again because the count is zero.
            taxiList.Clear();
            OnDataChanged(new EventArgs());
        }
        #endregion

        #region Public Members
        public IMDataReloadStrategy ReloadStrategy { set;get; }

        public IEnumerable<ETaxi> GetTaxiItems()
        {
            // Because a count of zero stands for "not loaded", a file that yields no rows is read
            // again on every call.
            if (taxiList.Count == 0)
            {
                CsvMapper<ETaxi> mapper = CreateCsvMapping();
                // This must follow CreateCsvMapping, which leaves column 1 without a converter.
                mapper.setConverter(1, GenericCSVConverters.GetTypeofAircraftConverter(aircraftRepo));
                int mapped = mapper.GetHeaders().Length;
                // Columns 0 through 12 are mapped, giving 13; a mismatch throws a plain Exception
                // before the file is read.
                int expected = 13;
                if (mapped != expected)
                {
                    throw new Exception(string.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'", Filename, mapped, expected));
                } 
                taxiList = ASCSVHelper.readCsvFile<ETaxi>(csvPath.Name, mapper);
            }
            return taxiList;
        }

        /// <summary>
        /// Because this method is static, it takes the aircraft repository straight from the user's
        /// application instance rather than from an adapter's aircraftRepo.
        /// </summary>
        public static void IntegrityCheck(string templateDir, string configurationDir, global::ASInterfaces.UserInterfaces.IUser user)
        {
            // The cast requires the locator to resolve the account's default taxi location to an
            // MDirectoryAddress; any other result throws InvalidCastException.
            MDirectoryAddress personalDir = (MDirectoryAddress)new MTaxiLocator().ResolveLocation(MTaxiDefaultLocation.Create(user.CurrentAccount));
            ASFileName file = new ASFileName(System.IO.Path.Combine(personalDir.Path, Filename));
            string template = System.IO.Path.Combine(templateDir, file.FileName);
            // The template uses the same file name inside templateDir, and the .csc path swaps the
            // extension, so taxi.csv pairs with taxi.csc in configurationDir.
            string cscFilePath = System.IO.Path.Combine(configurationDir, System.IO.Path.ChangeExtension(file.FileName, "csc"));
            CsvMapper<ETaxi> mapper = CreateCsvMapping();
            mapper.setConverter(1, GenericCSVConverters.GetTypeofAircraftConverter(EApplication.UserInstance(user).AircraftManager.GetAircraftRepository()));
            ASCSVHelper.IntegrityCheck<ETaxi>(file.Name, cscFilePath, template, mapper);
        }
        #endregion

        #region Non-public members
        private static CsvMapper<ETaxi>  CreateCsvMapping()
        {
            CsvMapper<ETaxi> mapper = new CsvMapper<ETaxi>();
            mapper.SetMapping<string>(0, taxi => taxi.AirportIdentifier);

            mapper.SetMapping<IEnumerable<ASInterfaces.EntityInterfaces.IEAircraft>>(1, taxi => taxi.TypeOfAircraft);
            // The converter for column 1 is set by the caller from the relevant user's
            // aircraft repository.

            mapper.SetMapping<int>(2, taxi => taxi.FuelOut);

            mapper.SetMapping<int>(3, taxi => taxi.TimeOut);

            mapper.SetMapping<int>(4, taxi => taxi.FuelIn);

            mapper.SetMapping<int>(5, taxi => taxi.TimeIn);

            mapper.SetMapping<string>(6, taxi => taxi.RunwayId);

            // Columns 7 and 8 are times of day read with the military-time converter into TimeSpan
            // values, while columns 9 and 10 are dates.
            mapper.SetMapping<TimeSpan?>(7, taxi => taxi.FromTime);
            mapper.setConverter(7, ASCSVHelper.MilitaryTimeConverter);

            mapper.SetMapping<TimeSpan?>(8, taxi => taxi.ToTime);
            mapper.setConverter(8, ASCSVHelper.MilitaryTimeConverter);

            mapper.SetMapping<DateTime?>(9, taxi => taxi.FromDate);
            mapper.setConverter(9, ASCSVHelper.DateTimeConverter);

            mapper.SetMapping<DateTime?>(10, taxi => taxi.ToDate);
            mapper.setConverter(10, ASCSVHelper.DateTimeConverter);

            mapper.SetMapping<bool>(11, taxi => taxi.ActiveLanding);
            mapper.setConverter(11, ASCSVHelper.BooleanConverter);

            mapper.SetMapping<bool>(12, taxi => taxi.ActiveTakeoff);
            mapper.setConverter(12, ASCSVHelper.BooleanConverter);


            return mapper;
        }
        #endregion

        /// <summary>
        /// The null checks let Clean run even after ReloadStrategy has been set to null. The
        /// handler is detached before the strategy is cleaned, and the cache is then emptied in
        /// place.
        /// </summary>
        public void Clean()
        {
            if (ReloadStrategy != null)
            {
                ReloadStrategy.DataChanged -= ReloadStrategy_DataChanged;
                ReloadStrategy.Clean();
            }
            if(aircraftRepo != null)
            {
                // The repository is the one obtained for this adapter's user.
                aircraftRepo.Clean();
            }
            if(taxiList != null)
            {
                taxiList.Clear();
            }
        }

    }
}
