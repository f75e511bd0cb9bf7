/*
 * Declares one schedule row. It holds a flight number, Std and Sta as TimeSpan values, a Days
 * string, a FromDate to ToDate range, airports, aircraft, Pic and route, all settable.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightAgendaItem: IEquatable<IEFlightAgendaItem>, Identifiable<int> 
    {
        /// <summary>
        /// Id is declared as an int, which matches the Identifiable&lt;int&gt; base.
        /// </summary>
        int Id { get; set; }
        string FlightNumber { get; set; }
        TimeSpan Std { get; set; }
        TimeSpan Sta { get; set; }

        string Days { get; set; }
        DateTime FromDate { get; set; }
        DateTime ToDate { get; set; }
        string DepartureAirport { get; set; }
        string ArrivalAirport { get; set; }
        string Aircraft { get; set; }
        string Pic { get; set; }
        string Route { get; set; }
    }
}
