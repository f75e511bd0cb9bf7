/*
 * Loads extra per-airport data from a semicolon-separated aptdata.csv file in a given directory,
 * keeps it in memory and hands out copies of it. The constructor checks the file, subscribes to a
 * file-change reload strategy and then loads the data right away. Each file change reloads the
 * list and then raises DataChanged. Reading turns each row's first column into zero or more
 * airports and gives each airport its own EAdditionalAirportInfo filled from that row. Loading and
 * reading take the same lock object, so the list is not read while it is being replaced.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using LumenWorks.Framework.IO.Csv;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.DataReloadStrategies;
using System.IO;

namespace SelnoTix.Domain.Airport
{
    public class MAdditionalAirportInfoCSVAdapter : IMAdditionalAirportInfoCSVAdapter, IMUserDataAdapter
    {
        private static ASLog s_log = ASLogManager.Instance.GetLogger(typeof(MAdditionalAirportInfoCSVAdapter));

        private ASFileName CsvPath;

        /// <summary>
        /// Null until the first load finishes, and GetAdditionalAirportInformation reloads when it
        /// finds null. Each reload replaces the whole list, and the list is never edited in place.
        /// </summary>
        private List<IEAdditionalAirportInfo> additionalAirportInfo = null;

        private IUser User { get; }

        private string m_Filename = "aptdata.csv";
        public MAdditionalAirportInfoCSVAdapter(string Directory, IUser user)
        {
            // The path is the given directory joined to the fixed file name, using the platform's
            // separator.
            this.CsvPath = new ASFileName(System.IO.Path.Combine(Directory, m_Filename));
            this.User = user;
            if (!this.CsvPath.IsWellFormed)
            {
                throw new AirportAdapterException(new FormatException(string.Format("Filename {0} not wellformed", this.CsvPath.Name)));
            }
            // Both checks run before the reload strategy is created, so a bad path fails
            // construction with no subscription left attached.
            if (!this.CsvPath.Exists)
            {
                throw new AirportAdapterException(new FileNotFoundException(string.Format("{0} not found, directory path was: {1}", this.CsvPath.FileName, this.CsvPath.Name)));
            }
            this.ReloadStrategy = new MFileChangedDataReloadStrategy(CsvPath);
            this.ReloadStrategy.DataChanged += new EventHandler(this.ReloadStrategy_DataChanged);
            // Loading here means a malformed file also fails construction, wrapped in
            // AirportAdapterException by the loader.
            ReloadData();
        }

        public IEnumerable<IEAdditionalAirportInfo> GetAllData()
        {
            return GetAdditionalAirportInformation();
        }

        public void Clean()
        {
        }

        public List<IEAdditionalAirportInfo> GetAdditionalAirportInformation()
        {
            // Monitor locks are reentrant, so the nested lock that ReloadData takes on the same
            // thread does not block.
            lock (dataLock)
            {
                if (additionalAirportInfo == null)
                {
                    ReloadData();
                }
                // A new list is returned each time, so callers can add or remove items without
                // touching the cache, though the entries themselves are shared.
                return new List<IEAdditionalAirportInfo>(additionalAirportInfo);
            }
        }
        #region DataHandling
        /// <summary>
        /// Field initializers run before the constructor body, so this lock already exists when the
        /// constructor calls ReloadData.
        /// </summary>
        private readonly object dataLock = new object();

        private void ReloadData()
        {
            lock (dataLock)
            {
                additionalAirportInfo = LoadAllAdditionalAirportInformation();
            }
        }

        private List<IEAdditionalAirportInfo> LoadAllAdditionalAirportInformation()
        {
            List<IEAdditionalAirportInfo> result = new List<IEAdditionalAirportInfo>();
            // hasHeaders is true, so the first line is read as headers, and ';' separates fields.
            // FileShare.Read lets others read the file but not write to it while it is open.
            using (var reader = new CachedCsvReader(new StreamReader(
                new System.IO.FileStream(CsvPath.Name, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)), true, ';'))
            {
                try
                {
                    while (reader.ReadNextRecord())
                    {
                        // This counts the header names, not the current record's fields, so a
                        // header line with fewer than 8 columns fails the whole load at the first
                        // record.
                        int columnCount = reader.GetFieldHeaders().Count();
                        if (columnCount < 8)
                        {
                            throw new Exception(string.Format("'{0}' -  Missing columns - Readed '{1}' - Expected '{2}'", m_Filename, columnCount, 8));
                        }
                        // One cell can yield several airports. A row whose cell matches no airport
                        // is skipped, with a warning only when the cell is not blank.
                        var apts = GenericCSVConverters.GetAirportList(reader[0], AirportManager.GetInstance(DateTime.UtcNow, User), true);
                        if (apts.Count > 0)
                        {
                            foreach (var apt in apts)
                            {
                                EAdditionalAirportInfo additionalAirportInfo = new EAdditionalAirportInfo();
                                // LoadInfo runs once per airport, so each airport gets its own
                                // entity holding the same values from the same row.
                                LoadInfo(reader, additionalAirportInfo);
                                additionalAirportInfo.Airport = apt;
                                result.Add(additionalAirportInfo);
                            }
                        }
                        else if (!string.IsNullOrWhiteSpace(reader[0]))
                        {
                            s_log.WarningFormat("Unable to parse additional airport information with ICAO identifier = {0}", reader[0]);
                        }
                    }
                }
                catch (Exception e)
                {
                    // Every failure is wrapped here, including the column check and LoadInfo's own
                    // AirportAdapterException, so callers see one exception type and get no
                    // partial list.
                    throw new AirportAdapterException("Error during additional airport information load", e);
                }
            }
            return result;
        }

        private void LoadInfo(CachedCsvReader reader, EAdditionalAirportInfo additionalAirportInfo)
        {
            string icao = reader[0];
            string sidDistance = reader[1];
            string starDistance = reader[2];
            string airportCategory = reader[3];
            string shouldUseSidStarInAtcName = reader[6];
            // Only columns 0 to 3, 6 and 7 are read.
            string comment = reader[7];

            // The comment is set even when the ICAO cell is empty and the method returns early.
            additionalAirportInfo.Comment = comment;

            try
            {
                if (string.IsNullOrEmpty(icao))
                {
                    return;
                }

                // A blank cell leaves the entity's default value in place instead of storing an
                // empty string.
                if (!string.IsNullOrWhiteSpace(sidDistance))
                {
                    additionalAirportInfo.SIDDistance = sidDistance;
                }
                if (!string.IsNullOrWhiteSpace(starDistance))
                {
                    additionalAirportInfo.STARDistance = starDistance;
                }
                if (!string.IsNullOrWhiteSpace(airportCategory))
                {
                    additionalAirportInfo.AirportCategory = airportCategory;
                }
                if (!string.IsNullOrWhiteSpace(shouldUseSidStarInAtcName))
                {
                    bool value;
                    // bool.TryParse accepts "true" or "false" in any case. Otherwise a trimmed "y"
                    // in any case means true, so " Y " gives true, while "no" or "1" leaves the
                    // value unchanged.
                    if (bool.TryParse(shouldUseSidStarInAtcName, out value))
                        additionalAirportInfo.ShouldUseSIDSTARInATC = value;
                    else if (shouldUseSidStarInAtcName.Trim().ToLowerInvariant() == "y")
                        additionalAirportInfo.ShouldUseSIDSTARInATC = true;
                }

            }
            catch (FormatException e)
            {
                throw new AirportAdapterException("Unable to parse airport additional information values", e);

            }
        }
        #endregion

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
            // The reload runs before the event so handlers read the new data. If the reload
            // throws, the event is not raised.
            ReloadData();
            OnDataChanged(new EventArgs());
        }

        #endregion

        public IMDataReloadStrategy ReloadStrategy { get; set; }
    }
}
