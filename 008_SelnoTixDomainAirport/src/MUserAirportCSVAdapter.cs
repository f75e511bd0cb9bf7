/*
 * Serves user-defined airports read from userapt.csv in a given directory, turning the raw rows
 * into airport entities on each query. The constructor loads the file once into a list of
 * clsUserAptData. Lookups filter that list and build new EUserAirport objects on every call. The
 * file-change reload strategy only forwards its DataChanged event, and the list itself is not
 * reread here. Clean detaches from the strategy and empties the list.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.Legacy.UserAirports;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SelnoTix.Domain.Airport
{
    public class MUserAirportCSVAdapter : IMAirportDataAdapter, IMGenericAdapter<string, IAirport>, IMUserDataAdapter
    {
        private static ASLog log = ASLogManager.Instance.GetLogger(typeof(MUserAirportCSVAdapter));

        private List<clsUserAptData> userAirportList;
        private NavigationManager m_NavManager;
        private string m_Filename = "userapt.csv";
        public MUserAirportCSVAdapter(string CSVPath)
        {
            // If the file is missing, a not-found exception with warning severity is thrown
            // instead of loading an empty list.
            ASFileName fileName = new ASFileName(System.IO.Path.Combine(CSVPath, m_Filename));
            if (fileName.Exists)
            {
                m_NavManager = NavigationDataManagerAccessor.Instance(DateTime.UtcNow, true);
                ReloadStrategy = new MFileChangedDataReloadStrategy(fileName);
                ReloadStrategy.DataChanged += this.ReloadStrategy_DataChanged;

                try
                {
                    // Any load failure is wrapped twice: first as ASLegacyException, then as
                    // AirportInvalidUserDataException with the resource message.
                    userAirportList = clsUserAptFile.Load(fileName.Name);
                }
                catch (Exception e)
                {
                    ASLegacyException ex = new ASLegacyException(e);
                    throw new AirportInvalidUserDataException(Resources.ERR_USER_AIRPORT_FILE_INVALID, ex);
                }
            }
            else
            {
                throw new AirportUserAirportFileNotFoundException(string.Format(Resources.ERR_USER_AIRPORT_FILE_NOT_FOUND, fileName.Name), null, SeverityLevel.Warn, null);
            }
        }

        public IAirport GetAirportByICAO(string ICAO)
        {
            // The match uses string.Equals, so it is exact and case-sensitive. When several rows
            // share the ID, all of them are converted and the first in file order is returned.
            var userAirports = this.userAirportList.Where(userAirport => userAirport.ID.Equals(ICAO));
            if (userAirports.Count() > 0)
            {
                return loadUserAirport(userAirports).First();
            }
            else
            {
                return null;
            }
        }

        public IAirport GetAirportByExactName(string Name)
        {
            return null;
        }

        public IAirport GetAirportByIATA(string IATA)
        {
            var userAirports = this.userAirportList.Where(userAirport => userAirport.Iata.Equals(IATA));
            if (userAirports.Count() > 0)
            {
                return loadUserAirport(userAirports).First();
            }
            else
            {
                return null;
            }
        }

        public List<IAirport> GetAirportByNameSearch(string name)
        {
            // Contains is an ordinal, case-sensitive substring test. No match gives an empty list,
            // not null.
            var userAirports = this.userAirportList.Where(
                    userAirport => userAirport.Name.Contains(name));

            return loadUserAirport(userAirports).ToList().Select(airport => (IAirport)airport).ToList();
        }

        public ICollection<IAirport> GetAllAirports()
        {
            // Every row is converted on each call, so the work grows with the file and the
            // returned objects are new each time.
            IEnumerable<clsUserAptData> userAirports = userAirportList.Select(userAirport => userAirport);
            return loadUserAirport(userAirports).ToList().Select(airport => (IAirport)airport).ToList();
        }



        private ICollection<EUserAirport> loadUserAirport(IEnumerable<clsUserAptData> oldAirports)
        {
            try
            {
                List<EUserAirport> airports = new List<EUserAirport>();
                foreach (clsUserAptData oldAirport in oldAirports)
                {
                    double lat = 0;
                    double lon = 0;

                    // A failed parse sets the value to 0, so a bad coordinate places the airport
                    // at 0 instead of failing. Parsing uses the current culture.
                    double.TryParse(oldAirport.Lat, out lat);
                    double.TryParse(oldAirport.Lon, out lon);
                    // The airport is always typed Public, and its elevation and IATA code come
                    // straight from the row.
                    EUserAirport userAirport = new EUserAirport(new EPoint(-1, lat, lon, oldAirport.Fir, oldAirport.Fir, oldAirport.ID, "", oldAirport.Var.ToString(), "", oldAirport.Name),
                        false, "0", AirportTypeEnum.Public, oldAirport.Elev, false, oldAirport.Iata);
                    int length = 0;
                    // A runway length that cannot be parsed becomes 0.
                    int.TryParse(oldAirport.RwyL, out length);
                    // One runway named RW is built per airport at the airport's own coordinates,
                    // passing the parsed length and the airport.
                    ERunway runway = new ERunway(
                        new EPoint(-1, lat, lon, oldAirport.Fir, oldAirport.Fir, "RW", "", oldAirport.Var.ToString(), "", "RW"), userAirport, 0,
                        length);
                    airports.Add(userAirport);
                }
                return airports;
            }
            catch (ASException e)
            {
                // Only ASException is wrapped here, and other exception types pass through
                // unchanged.
                throw new AirportInvalidUserDataException(Resources.ERR_USER_AIRPORT_FILE_INVALID, e);
            }
        }

        #region Events

        public event EventHandler DataChanged;

        protected virtual void OnDataChanged(EventArgs e)
        {
            if ((DataChanged != null))
            {
                DataChanged(this, e);
            }
        }

        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // The event is raised without rereading the file, so data returned afterwards still
            // comes from the constructor's load.
            OnDataChanged(new EventArgs());
        }
        #endregion

        public IEnumerable<IAirport> GetAllData()
        {
            return GetAllAirports();
        }

        public IAirport GetData(string identifier)
        {
            // The generic identifier is treated as an ICAO code.
            return this.GetAirportByICAO(identifier);
        }

        public void Clean()
        {
            if (ReloadStrategy != null)
            {
                ReloadStrategy.DataChanged -= ReloadStrategy_DataChanged;
                ReloadStrategy.Clean();
            }

            // After Clean the list is empty, so lookups return null or empty collections.
            if (userAirportList != null)
            {
                userAirportList.Clear();
            }
        }
        public IMDataReloadStrategy ReloadStrategy { get; set; }
    }
}
