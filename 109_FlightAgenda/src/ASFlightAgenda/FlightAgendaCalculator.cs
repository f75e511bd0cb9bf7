using System;
using System.Collections.Generic;
using ASFlightAgenda.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace ASFlightAgenda
{
    /// <summary>
    /// Expands the agenda's recurring flights into dated flights: one on each date of an item's period whose weekday
    /// (Monday = position 1 of Days) is not '0'. An arrival time of day before the departure's is on the next day.
    /// </summary>
    public class FlightAgendaCalculator
    {
        public IEnumerable<IEFlightListSpecification> Calculate(IEnumerable<IEFlightAgendaItem> items)
        {
            var flights = new List<IEFlightListSpecification>();
            foreach (var item in items)
            {
                for (var date = item.FromDate.Date; date <= item.ToDate.Date; date = date.AddDays(1))
                {
                    int day = ((int)date.DayOfWeek + 6) % 7;
                    if (item.Days == null || item.Days.Length <= day || item.Days[day] == '0')
                        continue;
                    var std = date + item.Std;
                    flights.Add(new EFlightListSpecification
                    {
                        FlightNumber = item.FlightNumber,
                        Std = std,
                        Sta = date + item.Sta < std ? date.AddDays(1) + item.Sta : date + item.Sta,
                        DepartureAirport = item.DepartureAirport,
                        ArrivalAirport = item.ArrivalAirport,
                        Aircraft = item.Aircraft,
                        Pic = item.Pic
                    });
                }
            }
            return flights;
        }
    }
}
