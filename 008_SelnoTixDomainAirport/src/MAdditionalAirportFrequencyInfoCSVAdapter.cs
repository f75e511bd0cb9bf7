/*
 * Loads extra per-airport frequency information from addinfo.csv in a given directory and serves
 * it as IEAdditionalAirportInfo objects. The constructor checks the path, loads the file once and
 * subscribes to a file-change reload strategy, which reloads the data and then raises DataChanged.
 * Each semicolon-separated row of eleven columns, an ICAO code plus five frequency/text pairs, is
 * mapped to EAdditionalInformation. The row's code is then resolved to an airport through
 * AirportManager, and rows whose airport is not found are dropped. Loading and reading share one
 * lock, and readers get a copy of the list.
 */
using System;
using System.Collections.Generic;
using System.IO;

using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;


namespace SelnoTix.Domain.Airport
{
    public class MAdditionalAirportFrequencyInfoCSVAdapter : IMAdditionalAirportFrequencyInfoCSVAdapter, IMUserDataAdapter
    {
        private ASFileName csvPath;
        /// <summary>
        /// Cached rows. Null only before the first load, since a failed load throws instead of
        /// assigning.
        /// </summary>
        private List<IEAdditionalAirportInfo> m_AdditionalAirportInfo;

        /// <summary>
        /// Passed to AirportManager.GetInstance each time a code is resolved.
        /// </summary>
        private global::ASInterfaces.UserInterfaces.IUser User { get; }

        private readonly string m_Filename = "addinfo.csv";
        private readonly object dataLock = new Object();

        /// <summary>
        /// Throws AirportAdapterException if the path is malformed or the file is missing. A
        /// failure during the initial load also propagates out of the constructor.
        /// </summary>
        public MAdditionalAirportFrequencyInfoCSVAdapter(string Directory, global::ASInterfaces.UserInterfaces.IUser user)
        {
            this.csvPath = new ASFileName(System.IO.Path.Combine(Directory, this.m_Filename));
            this.User = user;

            if (!this.csvPath.IsWellFormed)
            {
                throw new AirportAdapterException(new FormatException(String.Format("Filename {0} not wellformed", this.csvPath.Name)));
            }

            if (!this.csvPath.Exists)
            {
                throw new AirportAdapterException(new System.IO.FileNotFoundException(String.Format("{0} not found, directory path was: {1}", this.csvPath.FileName, this.csvPath.Name)));
            }

            // Each detected file change reloads the list under dataLock and then notifies
            // DataChanged subscribers.
            this.ReloadStrategy = new MFileChangedDataReloadStrategy(this.csvPath);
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
        /// Returns a new list on each call, so callers may change it without touching the cache;
        /// the items themselves are shared. If nothing is cached yet it loads first, which works
        /// because C# locks are re-entrant on the same thread.
        /// </summary>
        public List<IEAdditionalAirportInfo> GetAdditionalAirportInformation()
        {
            lock (this.dataLock)
            {
                if (this.m_AdditionalAirportInfo == null)
                {
                    this.ReloadData();
                }
                return new List<IEAdditionalAirportInfo>(this.m_AdditionalAirportInfo);
            }

        }

        private void ReloadData()
        {
            lock (this.dataLock)
            {
                // If loading throws, this assignment does not happen and the previous list stays
                // cached.
                this.m_AdditionalAirportInfo = this.LoadAllAdditionalAirportInformation();
            }
        }

        /// <summary>
        /// Builds the list from scratch. Any exception, including too few columns, is rethrown
        /// wrapped in AirportAdapterException.
        /// </summary>
        private List<IEAdditionalAirportInfo> LoadAllAdditionalAirportInformation()
        {
            var addInfos = new List<IEAdditionalAirportInfo>();

            try
            {
                var csvMapper = createCsvMapping();

                var headerCount = csvMapper.GetHeaders().Length;
                // Requires the mapper to report at least 11 columns, matching indexes 0 to 10 set
                // in createCsvMapping.
                if (headerCount < 11)
                {
                    throw new Exception(string.Format("'{0}' -  Missing columns - Readed '{1}' - Expected '{2}'", this.m_Filename, headerCount, 11));
                }

                //"ICAO";"Frequency1";"Text1";"Frequency2";"Text2";"Frequency3";"Text3";"Frequency4";"Text4";"Frequency5";"Text5"
                var csvAirportInfos = ASCSVHelper.readCsvFile<EAdditionalInformation>(this.csvPath.Name, csvMapper, ';', false);

                foreach (var addInfo in csvAirportInfos)
                {
                    var a = new EAdditionalAirportInfo();
                    this.LoadInfo(addInfo, a);

                    // Only rows whose code resolved to an airport are kept. A row whose code did
                    // not resolve is logged at debug level, and a row with a blank code is dropped
                    // without a log entry.
                    if (a.Airport != null)
                    {
                        addInfos.Add(a);
                    }
                    else if (!string.IsNullOrWhiteSpace(addInfo.AirportICAOCode))
                    {
                        ASLogManager.Instance
                            .GetLogger(typeof(MAdditionalAirportFrequencyInfoCSVAdapter))
                            .DebugFormat("Unable to parse additional airport information with ICAO identifier = {0}", addInfo.AirportICAOCode);
                    }
                }

            }
            catch (Exception e)
            {
                // Covers failures from the mapper, the CSV reader, airport lookup and LoadInfo
                // alike.
                throw new AirportAdapterException("Error during airport additional frequency information load", e);
            }
            return addInfos;
        }

        /// <summary>
        /// Looks the airport up by the upper-cased code, so "abcd" and "ABCD" resolve alike. A
        /// blank code leaves Airport unset.
        /// </summary>
        private void LoadAirportField(string airportICAOCode, EAdditionalAirportInfo additionalAirportInfo)
        {
            string icao = airportICAOCode;
            if (!string.IsNullOrWhiteSpace(icao))
            {
                // Obtained for each row, with the current UTC time and the adapter's user.
                var am = AirportManager.GetInstance(DateTime.UtcNow, this.User);
                additionalAirportInfo.Airport = am.GetAirportByICAO(icao.ToUpperInvariant());
            }
        }


        /// <summary>
        /// Fills Airport and the five frequency/text pairs; null or empty cells become empty
        /// strings so consumers need no null checks. A null or empty code returns early, leaving
        /// Airport null so the caller drops the row.
        /// </summary>
        private void LoadInfo(EAdditionalInformation addInfo, EAdditionalAirportInfo additionalAirportInfo)
        {
            string icao = addInfo.AirportICAOCode;
            try
            {
                if (string.IsNullOrEmpty(icao))
                    return;
                this.LoadAirportField(icao, additionalAirportInfo);


                // Reuses an existing frequency object and creates one only when none is set.
                if (additionalAirportInfo.FrequencyInformation == null)
                {
                    additionalAirportInfo.FrequencyInformation = new EAdditionalAirportFrequencyInformation();
                }

                additionalAirportInfo.FrequencyInformation.Frequency1 = string.IsNullOrEmpty(addInfo.Frequency1) ? string.Empty : addInfo.Frequency1;
                additionalAirportInfo.FrequencyInformation.Text1 = string.IsNullOrEmpty(addInfo.Text1) ? string.Empty : addInfo.Text1;
                additionalAirportInfo.FrequencyInformation.Frequency2 = string.IsNullOrEmpty(addInfo.Frequency2) ? string.Empty : addInfo.Frequency2;
                additionalAirportInfo.FrequencyInformation.Text2 = string.IsNullOrEmpty(addInfo.Text2) ? string.Empty : addInfo.Text2;
                additionalAirportInfo.FrequencyInformation.Frequency3 = string.IsNullOrEmpty(addInfo.Frequency3) ? string.Empty : addInfo.Frequency3;
                additionalAirportInfo.FrequencyInformation.Text3 = string.IsNullOrEmpty(addInfo.Text3) ? string.Empty : addInfo.Text3;
                additionalAirportInfo.FrequencyInformation.Frequency4 = string.IsNullOrEmpty(addInfo.Frequency4) ? string.Empty : addInfo.Frequency4;
                additionalAirportInfo.FrequencyInformation.Text4 = string.IsNullOrEmpty(addInfo.Text4) ? string.Empty : addInfo.Text4;
                additionalAirportInfo.FrequencyInformation.Frequency5 = string.IsNullOrEmpty(addInfo.Frequency5) ? string.Empty : addInfo.Frequency5;
                additionalAirportInfo.FrequencyInformation.Text5 = string.IsNullOrEmpty(addInfo.Text5) ? string.Empty : addInfo.Text5;
            }
            catch (FormatException fe)
            {
                // The outer catch in LoadAllAdditionalAirportInformation wraps this exception once
                // more.
                throw new AirportAdapterException("Unable to parse airport additional frequency information values", fe);
            }
        }



        /// <summary>
        /// Maps column index to property: 0 is the ICAO code, odd indexes are frequencies and the
        /// following even indexes their texts. For example, column 3 is Frequency2 and column 4 is
        /// Text2.
        /// </summary>
        private static CsvMapper<EAdditionalInformation> createCsvMapping()
        {
            var csvMapper = new CsvMapper<EAdditionalInformation>();
            csvMapper.SetMapping<string>(0, addInfo => addInfo.AirportICAOCode);
            csvMapper.SetMapping<string>(1, addInfo => addInfo.Frequency1);
            csvMapper.SetMapping<string>(2, addInfo => addInfo.Text1);
            csvMapper.SetMapping<string>(3, addInfo => addInfo.Frequency2);
            csvMapper.SetMapping<string>(4, addInfo => addInfo.Text2);
            csvMapper.SetMapping<string>(5, addInfo => addInfo.Frequency3);
            csvMapper.SetMapping<string>(6, addInfo => addInfo.Text3);
            csvMapper.SetMapping<string>(7, addInfo => addInfo.Frequency4);
            csvMapper.SetMapping<string>(8, addInfo => addInfo.Text4);
            csvMapper.SetMapping<string>(9, addInfo => addInfo.Frequency5);
            csvMapper.SetMapping<string>(10, addInfo => addInfo.Text5);
            return csvMapper;
        }




        #region "Datachange"
        public event EventHandler DataChanged;

        protected virtual void OnDataChanged(EventArgs e)
        {
            if (this.DataChanged != null)
            {
                this.DataChanged(this, e);
            }
        }

        /// <summary>
        /// Called by the reload strategy when the file changes. Reloading comes first so
        /// DataChanged handlers read the new data; if the reload throws, DataChanged is not raised.
        /// </summary>
        void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            this.ReloadData();
            this.OnDataChanged(new EventArgs());
        }

        /// <summary>
        /// Set in the constructor to a file-change strategy on the CSV path.
        /// </summary>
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
