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
            // The specifier form takes its first two entries as the current list and no area.
            if (boForm_SpecifyApts)
            {
                table.Rows.Add("[ Current list (from file) ]");
                table.Rows.Add("[ None ]");
            }
            lock (m_Areas)
                foreach (string name in Areas(userName, password).Keys.OrderBy(n => n, StringComparer.OrdinalIgnoreCase))
                    table.Rows.Add(name);
            return DataSetOf(table);
        }

        public int InsertAreaNameInDB(string areaName, string userName, string password)
        {
            lock (m_Areas)
            {
                var areas = Areas(userName, password);
                if (areas.ContainsKey(areaName))
                    throw new FaultException("The area " + areaName + " exists already.");
                areas.Add(areaName, string.Empty);
            }
            return 1;
        }

        public int UpdateAreaNameInDB(string oldAreaName, string newAreaName, string userName, string password)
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
            return 1;
        }

        public int DeleteAreaNameInDB(string areaName, string userName, string password)
        {
            lock (m_Areas)
            {
                var areas = Areas(userName, password);
                Area(areas, areaName);
                areas.Remove(areaName);
            }
            return 1;
        }

        public int UpdateAreaNameAptsInDB(string areaName, string aptICAOsDelimited, string userName, string password)
        {
            lock (m_Areas)
            {
                var areas = Areas(userName, password);
                Area(areas, areaName);
                areas[areaName] = aptICAOsDelimited ?? string.Empty;
            }
            return 1;
        }

        public string GetEROPSAreaAptICAOsFromDB(string areaName, string userName, string password)
        {
            lock (m_Areas)
                return Area(Areas(userName, password), areaName);
        }

        /// <summary>
        /// One row (ICAO, IATA, Name) per code of the '>'-separated list, in its order; a code that
        /// airports.txt lacks keeps empty IATA and name. For the specifier form the rows also
        /// carry an unticked Usable and the airport's heading.
        /// </summary>
        public DataSet LoadAreaAptsCodesAndNames(string aptICAOsDelimited, bool boForm_SpecifyApts, string userName, string password)
        {
            KnownUser(userName, password);
            var airports = m_Data.Rows("airports");
            var table = AirportTable(boForm_SpecifyApts);
            foreach (string icao in (aptICAOsDelimited ?? string.Empty).Split(new[] { '>' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] airport = airports.FirstOrDefault(r => string.Equals(r[0], icao.Trim(), StringComparison.OrdinalIgnoreCase));
                AddAirport(table, boForm_SpecifyApts, icao.Trim().ToUpperInvariant(), airport?[1] ?? string.Empty, airport?[2] ?? string.Empty);
            }
            return DataSetOf(table);
        }

        /// <summary>
        /// A 3-letter code is looked up as IATA, any other as ICAO. Found: the airport's row and a
        /// second row naming the kind of code; not found: that one row alone.
        /// </summary>
        public DataSet AptCodeValidationAndLookup(string aptICAOorIATA, string userName, string password)
        {
            KnownUser(userName, password);
            string code = (aptICAOorIATA ?? string.Empty).Trim();
            int column = code.Length == 3 ? 1 : 0;
            string[] airport = m_Data.Rows("airports").FirstOrDefault(r => string.Equals(r[column], code, StringComparison.OrdinalIgnoreCase));
            var table = AirportTable(true);
            if (airport != null)
                AddAirport(table, true, airport[0], airport[1], airport[2]);
            table.Rows.Add(false, column == 1 ? "IATA code" : "ICAO code");
            table.Columns.RemoveAt(0);
            return DataSetOf(table);
        }

        /// <summary>
        /// For each airport of the sAptICAO table: its NOTAMs of data/notams.txt, one a line.
        /// </summary>
        public DataSet LoadNOTAMsForAllAptICAOsInAnArea(DataSet aptICAOs, string userName, string password)
        {
            KnownUser(userName, password);
            var notams = m_Data.Rows("notams");
            var table = new DataTable("NOTAMs");
            table.Columns.Add("sAptICAO");
            table.Columns.Add("sAllNOTAMsForAnApt");
            foreach (DataRow row in aptICAOs.Tables[0].Rows)
            {
                string icao = row["sAptICAO"].ToString();
                var lines = notams.Where(r => string.Equals(r[0], icao, StringComparison.OrdinalIgnoreCase)).Select(r => r[1]).ToList();
                table.Rows.Add(icao, lines.Count > 0 ? string.Join(Environment.NewLine, lines) : "No NOTAMs found.");
            }
            return DataSetOf(table);
        }

        public string TestConnect(string text) => text;

        /// <summary>The airport's NOTAMs, one a line.</summary>
        public string LoadNOTAMsForAptICAO(string aptICAO, string userName, string password)
        {
            var aptICAOs = new DataSet();
            aptICAOs.Tables.Add("Apts").Columns.Add("sAptICAO");
            aptICAOs.Tables[0].Rows.Add(aptICAO);
            return LoadNOTAMsForAllAptICAOsInAnArea(aptICAOs, userName, password).Tables[0].Rows[0][1].ToString();
        }

        private static DataTable AirportTable(bool boForm_SpecifyApts)
        {
            var table = new DataTable("Airports");
            if (boForm_SpecifyApts)
                table.Columns.Add("Usable", typeof(bool));
            table.Columns.Add("IATA");
            table.Columns.Add("ICAO");
            table.Columns.Add("Name");
            if (boForm_SpecifyApts)
                table.Columns.Add("AptHeading");
            return table;
        }

        private static void AddAirport(DataTable table, bool boForm_SpecifyApts, string icao, string iata, string name)
        {
            if (boForm_SpecifyApts)
                table.Rows.Add(false, iata, icao, name, icao + " / " + iata + " - " + name);
            else
                table.Rows.Add(iata, icao, name);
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
