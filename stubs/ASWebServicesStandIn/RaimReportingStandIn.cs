// Stand-in back-end (see Program.cs): the reporting service that hands a flight's RAIM prediction
// request on to the DW International RAIM service and returns its summary as PDF. That provider
// can't be had: this one writes the summary PDF of what the request holds (receiver, algorithm,
// each route's points and each airport with its time and RNP); it predicts no outage.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.ServiceModel;
using ASRaimPrediction.ReportingService;
using UglyToad.PdfPig.Content;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class RaimReportingStandIn : IReportingService
    {
        public byte[] GetDWIRaimPredictionSummary(string templateName, DWIRequest request)
        {
            if (string.IsNullOrEmpty(request?.User) || string.IsNullOrEmpty(request.Password))
                throw new FaultException("The RAIM provider account (user and password) is missing.");

            var lines = new List<string>
            {
                "RAIM prediction summary (" + templateName + ")" + (request.TestMode ? " TEST" : ""),
                "Flight " + request.FlightId + "  " + request.TailNumber + "  for " + request.Customer,
                "Receiver TSO-C" + request.Receiver.ToString().Substring(4).Replace('_', '/') + ", " + request.Algorithm + (request.BaroAided ? ", baro aided" : "")
                    + (request.SelectiveAvailability ? ", SA on" : "") + ", mask angle " + request.MaskAngle + " deg, every " + request.IntervalMinutes + " min",
                "Offsets " + request.Offsets?.Count + " x " + request.Offsets?.Minutes + " min, default RNP " + F(request.DefaultRNP)
            };
            foreach (var route in request.Routes ?? new RequestRoute[0])
            {
                lines.Add(route.Type + " " + route.Departure + "-" + route.Destination + " departing " + route.Waypoints?.DepartureTime.ToString("yyyy-MM-dd HH:mm"));
                foreach (var point in route.Waypoints?.Points ?? new RequestPoint[0])
                    lines.Add("  +" + F(point.MinutesFromDeparture) + " min " + point.Name + " " + F(point.Latitude) + " " + F(point.Longitude) + " " + F(point.ElevationFeet) + " ft RNP " + F(point.RNP));
            }
            foreach (var airport in request.Airports ?? new RequestAirport[0])
                lines.Add("Airport " + airport.Name + " at " + airport.DepartureTime.AddMinutes(airport.MinutesFromDeparture).ToString("yyyy-MM-dd HH:mm") + " RNP " + F(airport.RNP));
            return Pdf.Make(lines, PageSize.A4);
        }

        private static string F(double value) => value.ToString("0.##", CultureInfo.InvariantCulture);
    }
}
