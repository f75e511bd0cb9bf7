/*
 * Declares a flight list row: flight number, Std and Sta as full DateTime values, airports,
 * aircraft and Pic. It can be compared for equality and is identified by a string key.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightListSpecification : IEquatable<IEFlightListSpecification>, Identifiable<string>
    {
        string FlightNumber { get; set; }

        DateTime Std { get; set; }

        DateTime Sta { get; set; }

        string DepartureAirport { get; set; }

        string ArrivalAirport { get; set; }

        string Aircraft { get; set; }

        string Pic { get; set; }
    }
}
