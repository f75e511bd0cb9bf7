/*
 * Loads free-text remarks per airport from AirportInfos.xml in a given directory, resolving each
 * ICAO code to an airport through AirportManager. A missing file or one that fails to deserialize
 * is only logged at debug level and yields an empty list. The constructor loads once and hooks up
 * a file-change reload strategy; each reload replaces the cached list under a lock and then raises
 * DataChanged. Readers receive a copy of the cached list.
 */
using System;
using System.Collections.Generic;

using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Domain.Airport.AirportInformation;
using System.Xml.Serialization;
using System.IO;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.Airport
{
    public class MAdditionalAirportInfoXmlAdapter : IMAdditionalAirportInfoXmlAdapter, IMUserDataAdapter
    {
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(MAdditionalAirportInfoXmlAdapter));

        /// <summary>
        /// Full path of AirportInfos.xml; also the file watched by the reload strategy.
        /// </summary>
        private readonly ASFileName m_Filename;
        /// <summary>
        /// Cached entries, replaced as a whole on each reload under dataLock.
        /// </summary>
        private List<IEAdditionalAirportInfo> additionalAirportInfo;

        private global::ASInterfaces.UserInterfaces.IUser User { get; }

        /// <summary>
        /// Throws only for a malformed path. A missing file is logged, and the reload strategy is
        /// still created for that path.
        /// </summary>
        public MAdditionalAirportInfoXmlAdapter(string directory, global::ASInterfaces.UserInterfaces.IUser user)
        {
            m_Filename = new ASFileName(System.IO.Path.Combine(directory, "AirportInfos.xml"));

            this.User = user;

            if (!this.m_Filename.IsWellFormed)
            {
                throw new AirportAdapterException(new FormatException(String.Format("Filename {0} not wellformed", this.m_Filename.Name)));
            }

            if (!this.m_Filename.Exists)
            {
                var msg = string.Format("{0} not found, directory path was: {1}", this.m_Filename.FileName, this.m_Filename.Name);
                s_Log.Debug(msg);
            }

            this.ReloadStrategy = new MFileChangedDataReloadStrategy(this.m_Filename);
            this.ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
            this.ReloadData();
        }


        public IEnumerable<IEAdditionalAirportInfo> GetAllData()
        {
            return this.GetAdditionalAirportInformation();
        }

        public IEAdditionalAirportInfo GetData(string identifier)
        {
            throw new NotImplementedException();
        }

        public void Clean()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Returns a fresh copy, so callers cannot change the cache; loads first if nothing is
        /// cached, relying on the re-entrant lock.
        /// </summary>
        public List<IEAdditionalAirportInfo> GetAdditionalAirportInformation()
        {
            lock (dataLock)
            {
                if (this.additionalAirportInfo == null)
                {
                    this.ReloadData();
                }
                return new List<IEAdditionalAirportInfo>(this.additionalAirportInfo);
            }
        }

        /// <summary>
        /// Shared by reads and reloads, so a reader never sees a half-assigned list.
        /// </summary>
        readonly object dataLock = new Object();
        private void ReloadData()
        {
            lock (dataLock)
            {
                this.additionalAirportInfo = this.LoadAllAdditionalAirportInformation();
            }
        }

        /// <summary>
        /// Opens with FileShare.ReadWrite so the load still works while another process has the
        /// file open for writing. Deserialization errors are logged and give an empty list; errors
        /// when opening the file are not caught here.
        /// </summary>
        private List<IEAdditionalAirportInfo> LoadAllAdditionalAirportInformation()
        {
            var addInfos = new List<IEAdditionalAirportInfo>();

            if (!this.m_Filename.Exists)
            {
                return addInfos;
            }

            using (FileStream fs = new FileStream(this.m_Filename.Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                using (StreamReader reader = new StreamReader(fs))
                {
                    XmlSerializer ser = new XmlSerializer(typeof(clsAirportInfos));
                    clsAirportInfos airportInfo = null;

                    try
                    {
                        // The as cast yields null for an unexpected root type, which is then
                        // treated like a failed read.
                        airportInfo = ser.Deserialize(reader) as clsAirportInfos;
                    }
                    catch (Exception e)
                    {
                        s_Log.DebugFormat("Unable to deserialize airport information file: {0}{1}{2}", this.m_Filename.Name, Environment.NewLine, e.ToString());
                    }

                    if (airportInfo != null)
                    {
                        // Fetched once per load, with the current UTC time and the adapter's user.
                        var am = AirportManager.GetInstance(DateTime.UtcNow, this.User);
                        foreach (var airportInfoData in airportInfo)
                        {
                            // Items that are not clsAirportInfo, blank codes and codes that
                            // resolve to no airport are skipped without logging.
                            var clsAirportInfo = airportInfoData as clsAirportInfo;
                            if (clsAirportInfo != null)
                            {
                                var icao = clsAirportInfo.ICAO;
                                if (!string.IsNullOrWhiteSpace(icao))
                                {
                                    var airport = am.GetAirportByICAO(icao.ToUpperInvariant());
                                    if (airport != null)
                                    {
                                        var remarks = clsAirportInfo.Remarks;

                                        var a = new EAdditionalAirportInfo { Airport = airport, ImportantInformation = remarks};

                                        // Skips an entry already in the list, as judged by
                                        // EAdditionalAirportInfo's Equals.
                                        if (!addInfos.Contains(a))
                                        {
                                            addInfos.Add(a);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return addInfos;
        }


        #region"Datachange"

        public event EventHandler DataChanged;
        protected virtual void OnDataChanged(EventArgs e)
        {
            if (this.DataChanged != null)
            {
                this.DataChanged(this, e);
            }
        }

        /// <summary>
        /// Called on file change; reloads before raising DataChanged, so handlers see the new list.
        /// </summary>
        void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            this.ReloadData();
            this.OnDataChanged(new EventArgs());
        }

        public ASInterfaces.ManagerInterfaces.DataReload.IMDataReloadStrategy ReloadStrategy
        {
            get;
            set;
        }

        void ASInterfaces.AdapterInterfaces.IMUserDataAdapter.Clean()
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
