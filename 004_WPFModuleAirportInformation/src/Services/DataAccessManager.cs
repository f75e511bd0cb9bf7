/*
 * Sits between the module and a data provider, converting provider records to
 * AirportInformationData and back through a converter. GetAirportList must run first: it fills the
 * AllAirports cache, keyed by upper-cased ICAO, and GetAirportInformation returns null until then.
 * Lookups and saves hand out clones, so callers always edit copies and a cached object is replaced
 * only by a save that succeeds. The PDF methods convert the given data and leave file generation
 * to the provider.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace WPFModule.AirportInformation.Services
{
    internal class DataAccessManager : IDataAccessManager
    {
        private DataAccess.IDataProvider _dataProvider;
        private IDataObjectManager _dataConverter;

        public Dictionary<string, AirportInformationData> AllAirports { get; set; }



        public DataAccessManager(DataAccess.IDataProvider dataProvider, IDataObjectManager dataConverter)
        {
            _dataProvider = dataProvider;
            _dataConverter = dataConverter;
        }


        /// <summary>
        /// Replaces the whole cache. A code repeated after upper-casing makes Add throw, and since
        /// AllAirports is assigned only after the loop, the previous cache then stays in place.
        /// </summary>
        public void GetAirportList(DateTime datetime, out List<string> feedback)
        {
            //Get all Icaos
            AirportInformationData[] aps = _dataProvider.GetAirportList(datetime, out feedback).Select(x => (AirportInformationData)_dataConverter.ConvertToAirportInformationData(x)).OrderBy(x => x.ICAO).ToArray();
            var dic = new Dictionary<string, AirportInformationData>();
            foreach (var ap in aps)
            {
                dic.Add(ap.ICAO.ToUpper(), ap);
            }
            AllAirports = dic;

        }

        /// <summary>
        /// Lookup ignores case: "abcd" and "ABCD" both become key "ABCD", and the clone keeps the
        /// caller's edits out of the cache.
        /// </summary>
        public AirportInformationData GetAirportInformation(string icao)
        {
            if (AllAirports == null)
            {
                return null;
            }
            string key = icao.ToUpper();
            if (!AllAirports.ContainsKey(key))
            {
                return null;
            }
            return AllAirports[key].Clone();
        }

        public string GetAirportInformationPDF(IAirportInformationData airportInformation, out List<string> feedback)
        {
            var providerData = _dataConverter.ConvertToProviderData(airportInformation);
            // For ICAO "ABCD" this gives "ABCD_AirportInfo.pdf".
            var fileName = $"{airportInformation.ICAO}_AirportInfo.pdf";
            return _dataProvider.GenerateAirportInformationPDF(providerData, fileName, out feedback);
        }
        public string GetAcuKwikAsPDF(IAirportInformationData airportInformation, out List<string> feedback)
        {
            var providerData = _dataConverter.ConvertToProviderData(airportInformation);
            var fileName = $"{airportInformation.ICAO}_ACUKWIK.pdf";
            return _dataProvider.GetAcuKwikPDF(providerData, fileName, out feedback);
        }

        /// <summary>
        /// On success the cache entry is replaced by the saved data, and a copy of that cached instance
        /// is returned; on failure the converted input is returned unchanged.
        /// </summary>
        public AirportInformationData SaveAirportInformation(IAirportInformationData airportInformation, out List<string> feedback)
        {
            var providerData = _dataConverter.ConvertToProviderData(airportInformation);
            if (_dataProvider.SaveAirportInformation(providerData, out feedback))
            {
                // The result is rebuilt from providerData after the save rather than taken from
                // the input.
                airportInformation = _dataConverter.ConvertToAirportInformationData(providerData);
                if (AllAirports != null) 
                {
                    // Indexer assignment adds a missing key or replaces an existing one, so saving
                    // a new airport also creates its entry.
                    AllAirports[providerData.ICAO.ToUpper()] = (AirportInformationData)airportInformation;
                    return AllAirports[providerData.ICAO.ToUpper()].Clone();
                }
            }

            // Reached on failure and also on a save that succeeds while the cache is null, in
            // which case the reconverted object is returned without being cached.
            return (AirportInformationData)airportInformation;
        }
        public IContact CreateContact()
        {
            return _dataConverter.CreateContact();
        }
    }
}
