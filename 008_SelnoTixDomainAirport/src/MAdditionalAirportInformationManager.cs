/*
 * Serves additional airport information per user by merging three stores: a CSV file, an XML file
 * and a frequency CSV file, all found under the directory resolved for the user's current account.
 * CreateManagerInstance keeps one manager per user name, and the constructor builds the three
 * adapters once. GetAdditionalAirportInfo merges the stores into one record per airport
 * identifier, and the ICAO lookup searches that merged list. Recalculate uses the lookup to set
 * SID and STAR route flags and extra distances on a flight specification.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASLocation.Locator.GIS_Locators;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.NavigationDatabase;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Linq;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.Airport
{
    public class MAdditionalAirportInformationManager : MBaseUserManager<string, IEAdditionalAirportInfo>, IMAdditionalAirportInformationManager
    {
        IMAdditionalAirportInfoCSVAdapter m_CsvAdapter;
        IMAdditionalAirportInfoXmlAdapter m_XmlAdapter;
        IMAdditionalAirportFrequencyInfoCSVAdapter m_FreqCsvAdapter;

        /// <summary>
        /// Shared by all users of the class and created on first use; it is keyed by user name, so
        /// two IUser objects with the same name share one manager.
        /// </summary>
        static Dictionary<string, MAdditionalAirportInformationManager> listOfInstance;
        /// <summary>
        /// The adapter fields are still null here, so each getter builds and stores its adapter;
        /// the getters read User, which the base constructor has set by then.
        /// </summary>
        internal MAdditionalAirportInformationManager(IUser user) : base(user)
        {
            m_CsvAdapter = getCsvAdapter();
            m_XmlAdapter = getXmlAdapter();
            m_FreqCsvAdapter = getFreqCsvAdapter();
        }

        public static MAdditionalAirportInformationManager CreateManagerInstance(IUser user)
        {
            // Returns the cached manager for this user name, creating it on the first request;
            // later calls ignore any other state of the user object passed in.
            if (listOfInstance == null) { listOfInstance = new Dictionary<string, MAdditionalAirportInformationManager>(); }
            string strKey = user.UserNameString;
            if (!listOfInstance.ContainsKey(strKey))
            {
                MAdditionalAirportInformationManager newManager = new MAdditionalAirportInformationManager(user);
                listOfInstance.Add(strKey, newManager);
            }
            return listOfInstance[strKey];
        }

        /// <summary>
        /// Get CSV Adapter
        /// </summary>
        private IMAdditionalAirportInfoCSVAdapter getCsvAdapter()
        {
            // The adapter is built only once; its directory comes from resolving the current
            // account's default location, and the cast throws if the locator returns another kind
            // of address.
            if (m_CsvAdapter == null)
            {
                var location = MAdditionalAirportInformationDefaultLocation.Create(User.CurrentAccount);
                var locator = MAdditionalAirportInformationLocator.Instance;
                var filepath = ((MDirectoryAddress)locator.ResolveLocation(location)).Path;
                var adapter = new MAdditionalAirportInfoCSVAdapter(filepath, User);
                m_CsvAdapter = adapter;
                if (adapter != null)
                {
                    // Removing the handler before adding it keeps this call from attaching the
                    // handler twice to the adapter.
                    adapter.DataChanged -= userCsvDataAdapter_DataChanged;
                    adapter.DataChanged += userCsvDataAdapter_DataChanged;
                }
            }
            return m_CsvAdapter;
        }
        /// <summary>
        /// Get XML Adapter
        /// </summary>
        private IMAdditionalAirportInfoXmlAdapter getXmlAdapter()
        {
            if (m_XmlAdapter == null)
            {
                var location = MAdditionalAirportInformationDefaultLocation.Create(User.CurrentAccount);
                var locator = MAdditionalAirportInformationLocator.Instance;
                var filepath = ((MDirectoryAddress)locator.ResolveLocation(location)).Path;
                var adapter = new MAdditionalAirportInfoXmlAdapter(filepath, User);
                m_XmlAdapter = adapter;
                if (adapter != null)
                {
                    adapter.DataChanged -= userXmlDataAdapter_DataChanged;
                    adapter.DataChanged += userXmlDataAdapter_DataChanged;
                }
            }
            return m_XmlAdapter;
        }
        /// <summary>
        /// Get Frequency CSV Adapter
        /// </summary>
        /// <returns>Frequency CSV Adapter</returns>
        private IMAdditionalAirportFrequencyInfoCSVAdapter getFreqCsvAdapter()
        {
            if (m_FreqCsvAdapter == null)
            {
                var location = MAdditionalAirportInformationDefaultLocation.Create(User.CurrentAccount);
                var locator = new MAdditionalAirportFrequencyInformationLocator();
                var filepath = ((MDirectoryAddress)locator.ResolveLocation(location)).Path;
                var adapter = new MAdditionalAirportFrequencyInfoCSVAdapter(filepath, User);
                m_FreqCsvAdapter = adapter;
                if (adapter != null)
                {
                    adapter.DataChanged -= userFreqCsvDataAdapter_DataChanged;
                    adapter.DataChanged += userFreqCsvDataAdapter_DataChanged;
                }
            }
            return m_FreqCsvAdapter;
        }

        private void userCsvDataAdapter_DataChanged(object sender, System.EventArgs e)
        {
            m_CsvAdapter = getCsvAdapter();
        }

        private void userXmlDataAdapter_DataChanged(object sender, System.EventArgs e)
        {
            m_XmlAdapter = getXmlAdapter();
        }

        private void userFreqCsvDataAdapter_DataChanged(object sender, System.EventArgs e)
        {
            m_FreqCsvAdapter = getFreqCsvAdapter();
        }
        /// <summary>
        /// Get Additional Airport Info
        /// </summary>
        public IEnumerable<IEAdditionalAirportInfo> GetAdditionalAirportInfo()
        {
            try
            {
                // CSV rows are grouped by airport identifier and only the first row per identifier
                // is kept, so duplicate CSV entries are dropped and the dictionary starts with one
                // record per airport.
                var airportInfo = m_CsvAdapter.GetAdditionalAirportInformation().GroupBy(a => a.Airport.Identifier).ToDictionary(a => a.Key, a => a.First());
                var xmlList = m_XmlAdapter.GetAdditionalAirportInformation();
                // XML records that match a CSV airport are set aside before any XML record is
                // added, so this list holds only CSV matches.
                var listToProcess = xmlList.Where(i => airportInfo.ContainsKey(i.Airport.Identifier)).ToList();
                xmlList.Where(i => !airportInfo.ContainsKey(i.Airport.Identifier)).ToList().ForEach(i =>
                {
                    // This check keeps only the first XML record for an identifier that appears
                    // twice in the XML list; without it Add would throw on the duplicate.
                    if (!airportInfo.ContainsKey(i.Airport.Identifier))
                    {
                        airportInfo.Add(i.Airport.Identifier, i);
                    }
                });
                // Only ImportantInformation moves from a matching XML record onto the CSV record;
                // if the XML list repeats an identifier, the last one wins.
                listToProcess.ForEach(i => { airportInfo[i.Airport.Identifier].ImportantInformation = i.ImportantInformation; });

                var frequencyList = m_FreqCsvAdapter.GetAdditionalAirportInformation();
                // Frequency records are matched against the CSV and XML airports together and
                // merged the same way, copying only FrequencyInformation. For example, a CSV with
                // AAAA, an XML with AAAA and BBBB, and frequencies for BBBB and CCCC give three
                // records. AAAA is the CSV record with the XML important information, BBBB is the
                // XML record with its frequencies, and CCCC is the frequency record as it stands.
                listToProcess = frequencyList.Where(i => airportInfo.ContainsKey(i.Airport.Identifier)).ToList();
                frequencyList.Where(i => !airportInfo.ContainsKey(i.Airport.Identifier)).ToList().ForEach(i =>
                {
                    if (!airportInfo.ContainsKey(i.Airport.Identifier))
                    {
                        airportInfo.Add(i.Airport.Identifier, i);
                    }
                });
                listToProcess.ForEach(i => { airportInfo[i.Airport.Identifier].FrequencyInformation = i.FrequencyInformation; });
                return airportInfo.Values.ToList();
            }
            catch (Exception ex)
            {
                // Failures are logged as critical and rethrown with the original stack trace.
                ASLogManager.Instance.GetLogger(typeof(MAdditionalAirportInformationManager)).CriticalError("Get Additional Airport Info Failed.", ex);
                throw;
            }
        }
        /// <summary>
        ///Get Airport Info based on ICAO code.
        /// </summary>
        /// <param name="airportICAOCode">ICAO code</param>
        /// <returns>AdditioanlAirportInfo</returns>
        public IEAdditionalAirportInfo GetAdditionalAirportInfoByAirportICAOCode(string airportICAOCode)
        {
            // Each call repeats the full merge of all three stores, then matches the identifier
            // exactly and case-sensitively; null comes back when no airport matches.
            return GetAdditionalAirportInfo().FirstOrDefault(info => info.Airport.Identifier == airportICAOCode);
        }
        /// <summary>
        /// Recalculate Additional airport Distance
        /// </summary>
        public void Recalculate(IEFlightSpecification iFlightSpec)
        {
            //Recalculate SID Distance & for departure airport IFR Info 
            iFlightSpec.IncludeSIDInATCRoute = false;
            // Flags and distances are reset before each lookup so values from an earlier run do
            // not survive when an airport has no record; null means no extra distance.
            iFlightSpec.IncludeSTARInATCRoute = false;
            iFlightSpec.AdditionalSIDDistance = null;
            IEAdditionalAirportInfo depInfo = null;
            if (iFlightSpec != null && iFlightSpec.DepartureAirport != null)
            {
                depInfo = this.GetAdditionalAirportInfoByAirportICAOCode(iFlightSpec.DepartureAirport.Identifier);
                if (depInfo != null)
                {
                    // ShouldUseSIDSTARInATC only switches inclusion on; with no record or with the
                    // flag false, the value stays false.
                    if (depInfo.ShouldUseSIDSTARInATC) { iFlightSpec.IncludeSIDInATCRoute = true; }
                    if (!string.IsNullOrEmpty(depInfo.SIDDistance))
                    {
                        var distance = 0;
                        // TryParse leaves 0 for text that is not a whole number, so "12" gives 12
                        // while "12.5" or "abc" gives 0 rather than null.
                        int.TryParse(depInfo.SIDDistance, out distance);
                        iFlightSpec.AdditionalSIDDistance = distance;
                    }
                }
            }
            //Recalculate STAR Distance & for arrival airport IFR Info 
            iFlightSpec.AdditionalSTARDistance = null;
            IEAdditionalAirportInfo desInfo = null;
            if (iFlightSpec != null && iFlightSpec.DestinationAirport != null)
            {
                desInfo = this.GetAdditionalAirportInfoByAirportICAOCode(iFlightSpec.DestinationAirport.Identifier);
                if (desInfo != null)
                {
                    // The destination record decides STAR inclusion and the STAR distance, in the
                    // same way as the departure block.
                    if (desInfo.ShouldUseSIDSTARInATC) { iFlightSpec.IncludeSTARInATCRoute = true; }
                    if (!string.IsNullOrEmpty(desInfo.STARDistance))
                    {
                        var distance = 0;
                        int.TryParse(desInfo.STARDistance, out distance);
                        iFlightSpec.AdditionalSTARDistance = distance;
                    }
                }
            }
            //Calculate Additional Departure Alternate 1 Distance & for Arrival Alternate 1 Distance
            iFlightSpec.AdditionalDEPALT1Distance = null;
            iFlightSpec.AdditionalSTARAlt1Distance = null;
            IEAdditionalAirportInfo destAlt1Info = null;
            // desInfo here is the destination record found above, so the ALT1 departure distance
            // is that record's SID distance, while the ALT1 arrival distance is the ALT1 record's
            // STAR distance.
            if (iFlightSpec != null && iFlightSpec.ALT1 != null)
            {
                //Additional Departure Alternate 1 Distance from ORIGIN->DEP Aerodrome
                if (desInfo != null && !string.IsNullOrEmpty(desInfo.SIDDistance))
                {
                    var distance = 0;
                    int.TryParse(desInfo.SIDDistance, out distance);
                    iFlightSpec.AdditionalDEPALT1Distance = distance;
                }
                destAlt1Info = this.GetAdditionalAirportInfoByAirportICAOCode(iFlightSpec.ALT1.Identifier);
                //Additional Arrival Alternate 1 Distance to ALT1->ARRIVAL Aerodrome
                if (destAlt1Info != null && !string.IsNullOrEmpty(destAlt1Info.STARDistance))
                {
                    var distance = 0;
                    int.TryParse(destAlt1Info.STARDistance, out distance);
                    iFlightSpec.AdditionalSTARAlt1Distance = distance;
                }
            }
            //Calculate Additional Departure Alternate 2 Distance & for Arrival Alternate 2 Distance
            iFlightSpec.AdditionalDEPALT2Distance = null;
            iFlightSpec.AdditionalSTARAlt2Distance = null;
            IEAdditionalAirportInfo destAlt2Info = null;
            // One variable carries the ALT2 departure distance: the destination SID distance is
            // set first, and with UseNONJARCalculation the ALT1 record's SID distance replaces it
            // when present. A destination SID of 10 and an ALT1 SID of 25 give 25 in that mode and
            // 10 otherwise.
            var intDepAlt2Distance = 0;
            if (iFlightSpec != null && iFlightSpec.ALT2 != null)
            {
                //Additional Departure Alternate 2 Distance from ORIGIN->DEP Aerodrome
                if (desInfo != null && !string.IsNullOrEmpty(desInfo.SIDDistance))
                {
                    int.TryParse(desInfo.SIDDistance, out intDepAlt2Distance);
                    iFlightSpec.AdditionalDEPALT2Distance = intDepAlt2Distance;
                }
                //Additional Departure Alternate 2 Distance from ALT1->DEP Aerodrome
                if (iFlightSpec.UseNONJARCalculation && iFlightSpec.ALT1 != null && destAlt1Info != null)
                {
                    // destAlt1Info is filled only by the ALT1 block, so that block must run before
                    // this one for the ALT1 value to take effect.
                    if (!string.IsNullOrEmpty(destAlt1Info.SIDDistance))
                    {
                        int.TryParse(destAlt1Info.SIDDistance, out intDepAlt2Distance);
                        iFlightSpec.AdditionalDEPALT2Distance = intDepAlt2Distance;
                    }
                }
                // The ALT2 arrival distance comes from the ALT2 record's STAR distance.
                destAlt2Info = this.GetAdditionalAirportInfoByAirportICAOCode(iFlightSpec.ALT2.Identifier);
                //Additional Arrival Alternate 2 Distance to ALT2->ARRIVAL Aerodrome
                if (destAlt2Info != null && !string.IsNullOrEmpty(destAlt2Info.STARDistance))
                {
                    var intStarAlt2Distance = 0;
                    int.TryParse(destAlt2Info.STARDistance, out intStarAlt2Distance);
                    iFlightSpec.AdditionalSTARAlt2Distance = intStarAlt2Distance;
                }
            }
            //Calculate Additional Departure Air Situation Distance & for Ariival Ari Situation Distance
            iFlightSpec.AdditionalDEPTOALTDistance = null;
            iFlightSpec.AdditionalSTARTOAltDistance = null;
            IEAdditionalAirportInfo toAltInfo = null;
            // For DALT, the departure airport's SID distance and the DALT record's STAR distance
            // are used, each left null when the record or its text is missing.
            if (iFlightSpec != null && iFlightSpec.DALT != null)
            {
                //Additional Departure Air Situation distance from depAerodrome-> ToAlt
                if (depInfo != null && !string.IsNullOrEmpty(depInfo.SIDDistance))
                {
                    var distance = 0;
                    int.TryParse(depInfo.SIDDistance, out distance);
                    iFlightSpec.AdditionalDEPTOALTDistance = distance;
                }
                //Additional Arrival Air Situation distance form To Alt->ArrAerodrome
                toAltInfo = this.GetAdditionalAirportInfoByAirportICAOCode(iFlightSpec.DALT.Identifier);
                if (toAltInfo != null && !string.IsNullOrEmpty(toAltInfo.STARDistance))
                {
                    var distance = 0;
                    int.TryParse(toAltInfo.STARDistance, out distance);
                    iFlightSpec.AdditionalSTARTOAltDistance = distance;
                }
            }
        }
    }
}
