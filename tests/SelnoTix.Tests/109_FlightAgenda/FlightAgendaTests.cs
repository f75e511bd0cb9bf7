using System;
using System.Linq;
using ASFlightAgenda;
using ASFlightAgenda.Entity;
using Xunit;

namespace SelnoTix.Tests.FlightAgenda
{
    public class FlightAgendaTests
    {
        // J4: the agenda's recurring flight expanded into the dated flights that are uploaded; a night arrival is on
        // the next day.
        [Fact]
        public void J4_ARecurringFlightExpandsIntoItsDatedFlights()
        {
            var item = new EFlightAgendaItem { FlightNumber = "SX101", Days = "1030000", FromDate = new DateTime(2026, 12, 14), ToDate = new DateTime(2026, 12, 27),
                Std = new TimeSpan(23, 0, 0), Sta = new TimeSpan(1, 0, 0), DepartureAirport = "EKCH", ArrivalAirport = "ESSA", Aircraft = "OY-DEM", Pic = "ABE" };

            var flights = new FlightAgendaCalculator().Calculate(new[] { item }).ToList();

            Assert.Equal(new[] { 14, 16, 21, 23 }, flights.Select(f => f.Std.Day));
            Assert.All(flights, f => Assert.Equal(f.Std.AddHours(2), f.Sta));
            Assert.All(flights, f => Assert.Equal(new[] { "SX101", "EKCH", "ESSA", "OY-DEM", "ABE" }, new[] { f.FlightNumber, f.DepartureAirport, f.ArrivalAirport, f.Aircraft, f.Pic }));
        }
    }
}
