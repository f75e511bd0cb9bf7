// Stand-in back-end (see Program.cs): the Google Earth flight service. It answers a KML document of the
// user's account's flights that the crew briefing holds (data/registeredflights.txt and
// data/records/registeredflights.txt): those in the air now (STD passed, STA not) or those departing today (UTC),
// one placemark each with its route and times.
using System;
using System.Globalization;
using System.Linq;
using System.ServiceModel;
using System.Xml.Linq;
using SelnoTix.Foundation.ASWebServices.GoogleEarthFlightServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class GoogleEarthFlightStandIn : IGoogleEarthFlight
    {
        private static readonly XNamespace s_Kml = "http://www.opengis.net/kml/2.2";
        private readonly DataFiles m_Data;

        public GoogleEarthFlightStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public string GetCustomerAirborneFlights(string userName, string password)
        {
            DateTime now = DateTime.UtcNow;
            return Flights(userName, password, "Airborne flights", (std, sta) => std <= now && now < sta);
        }

        public string GetCustomerTodayFlights(string userName, string password)
        {
            DateTime today = DateTime.UtcNow.Date;
            return Flights(userName, password, "Today's flights", (std, sta) => std.Date == today);
        }

        private string Flights(string userName, string password, string title, Func<DateTime, DateTime, bool> selected)
        {
            string account = m_Data.User(userName, password)?[2];
            if (account == null)
                throw new FaultException("Unknown user name or wrong password.");

            var placemarks = m_Data.Rows("registeredflights").Concat(m_Data.Records("registeredflights"))
                .Where(r => string.Equals(r[0], account, StringComparison.OrdinalIgnoreCase))
                .Select(r => new { Row = r, Std = Time(r[8]), Sta = Time(r[9]) })
                .Where(f => selected(f.Std, f.Sta))
                .Select(f => new XElement(s_Kml + "Placemark",
                    new XElement(s_Kml + "name", f.Row[3]),
                    new XElement(s_Kml + "description", string.Format("{0} {1}-{2} {3:HH:mm}-{4:HH:mm}Z {5}", f.Row[2], f.Row[4], f.Row[5], f.Std, f.Sta, f.Row[11]))));
            return new XDocument(new XElement(s_Kml + "kml", new XElement(s_Kml + "Document", new XElement(s_Kml + "name", title + " " + account), placemarks))).ToString();
        }

        private static DateTime Time(string text) => DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal);
    }
}
