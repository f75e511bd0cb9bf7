// Stand-in back-end (see Program.cs): the EROPS alternates service. Area names and the airports
// of each area are kept per account (the user's PPS name in users.txt) from what callers send;
// airport codes and names come from data/airports.txt.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.ServiceModel;
using SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class EROPSAltsSpecifierStandIn : IEROPSAltsSpecifier
    {
        private readonly DataFiles m_Data;
        // account -> area name -> airports ('>'-separated ICAO codes)
        private readonly Dictionary<string, Dictionary<string, string>> m_Areas = new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);

        public EROPSAltsSpecifierStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public DataSet GetEROPSAreaNamesFromDB(bool boForm_SpecifyApts, string userName, string password)
        {
            var table = new DataTable("Areas");
            table.Columns.Add("AreaName");
            lock (m_Areas)
                foreach (string name in Areas(userName, password).Keys.OrderBy(n => n, StringComparer.OrdinalIgnoreCase))
                    table.Rows.Add(name);
            return DataSetOf(table);
        }

        public void InsertAreaNameInDB(string areaName, string userName, string password)
        {
            lock (m_Areas)
            {
                var areas = Areas(userName, password);
                if (areas.ContainsKey(areaName))
                    throw new FaultException("The area " + areaName + " exists already.");
                areas.Add(areaName, string.Empty);
            }
        }

        public void UpdateAreaNameInDB(string oldAreaName, string newAreaName, string userName, string password)
        {
            lock (m_Areas)
            {
                var areas = Areas(userName, password);
                string airports = Area(areas, oldAreaName);
                if (areas.ContainsKey(newAreaName))
                    throw new FaultException("The area " + newAreaName + " exists already.");
                areas.Remove(oldAreaName);
                areas.Add(newAreaName, airports);
            }
        }

        public void DeleteAreaNameInDB(string areaName, string userName, string password)
        {
            lock (m_Areas)
            {
                var areas = Areas(userName, password);
                Area(areas, areaName);
                areas.Remove(areaName);
            }
        }

        public void UpdateAreaNameAptsInDB(string areaName, string aptICAOsDelimited, string userName, string password)
        {
            lock (m_Areas)
            {
                var areas = Areas(userName, password);
                Area(areas, areaName);
                areas[areaName] = aptICAOsDelimited ?? string.Empty;
            }
        }

        public string GetEROPSAreaAptICAOsFromDB(string areaName, string userName, string password)
        {
            lock (m_Areas)
                return Area(Areas(userName, password), areaName);
        }

        /// <summary>
        /// One row (ICAO, IATA, Name) per code of the '>'-separated list, in its order; a code that
        /// airports.txt lacks keeps empty IATA and name.
        /// </summary>
        public DataSet LoadAreaAptsCodesAndNames(string aptICAOsDelimited, bool boForm_SpecifyApts, string userName, string password)
        {
            KnownUser(userName, password);
            var airports = m_Data.Rows("airports");
            var table = new DataTable("Airports");
            table.Columns.Add("ICAO");
            table.Columns.Add("IATA");
            table.Columns.Add("Name");
            foreach (string icao in (aptICAOsDelimited ?? string.Empty).Split(new[] { '>' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] airport = airports.FirstOrDefault(r => string.Equals(r[0], icao.Trim(), StringComparison.OrdinalIgnoreCase));
                table.Rows.Add(icao.Trim().ToUpperInvariant(), airport?[1] ?? string.Empty, airport?[2] ?? string.Empty);
            }
            return DataSetOf(table);
        }

        private Dictionary<string, string> Areas(string userName, string password)
        {
            string account = KnownUser(userName, password)[2];
            Dictionary<string, string> areas;
            if (!m_Areas.TryGetValue(account, out areas))
                m_Areas.Add(account, areas = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase));
            return areas;
        }

        private static string Area(Dictionary<string, string> areas, string areaName)
        {
            string airports;
            if (areaName == null || !areas.TryGetValue(areaName, out airports))
                throw new FaultException("There is no area " + areaName + ".");
            return airports;
        }

        private string[] KnownUser(string userName, string password)
        {
            return m_Data.User(userName, password) ?? throw new FaultException("Unknown user name or wrong password.");
        }

        private static DataSet DataSetOf(DataTable table)
        {
            var dataSet = new DataSet("EROPS");
            dataSet.Tables.Add(table);
            return dataSet;
        }
    }
}
