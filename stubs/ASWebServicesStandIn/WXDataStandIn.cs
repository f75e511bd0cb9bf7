// Stand-in back-end (see Program.cs): the WX data service. For each airport asked for it answers
// the airport's METAR and TAF from data/metars.txt and data/tafs.txt.
using System;
using System.Data;
using System.Linq;
using System.ServiceModel;
using SelnoTix.Foundation.ASWebServices.WXDataServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class WXDataStandIn : IWXData
    {
        private readonly DataFiles m_Data;

        public WXDataStandIn(DataFiles data)
        {
            m_Data = data;
        }

        /// <summary>
        /// One row (sAptICAO, sAllWXForAnApt) per airport of the sAptICAO table, in its order.
        /// </summary>
        public DataSet LoadWXForAllAptICAOsInAnArea(DataSet aptICAOs, string userName, string password)
        {
            if (m_Data.User(userName, password) == null)
                throw new FaultException("Unknown user name or wrong password.");
            var metars = m_Data.Rows("metars");
            var tafs = m_Data.Rows("tafs");
            var table = new DataTable("WX");
            table.Columns.Add("sAptICAO");
            table.Columns.Add("sAllWXForAnApt");
            foreach (DataRow row in aptICAOs.Tables[0].Rows)
            {
                string icao = row["sAptICAO"].ToString();
                string metar = metars.FirstOrDefault(r => string.Equals(r[0], icao, StringComparison.OrdinalIgnoreCase))?[1] ?? "No METAR found.";
                string taf = tafs.FirstOrDefault(r => string.Equals(r[0], icao, StringComparison.OrdinalIgnoreCase))?[1] ?? "No TAF found.";
                table.Rows.Add(icao, metar + Environment.NewLine + taf);
            }
            var dataSet = new DataSet("WX");
            dataSet.Tables.Add(table);
            return dataSet;
        }

        public string TestConnect(string text) => text;

        /// <summary>The airport's METAR and TAF, one a line.</summary>
        public string GetWXForAptICAO(string aptICAO, string userName, string password)
        {
            var aptICAOs = new DataSet();
            aptICAOs.Tables.Add("Apts").Columns.Add("sAptICAO");
            aptICAOs.Tables[0].Rows.Add(aptICAO);
            return LoadWXForAllAptICAOsInAnArea(aptICAOs, userName, password).Tables[0].Rows[0][1].ToString();
        }
    }
}
