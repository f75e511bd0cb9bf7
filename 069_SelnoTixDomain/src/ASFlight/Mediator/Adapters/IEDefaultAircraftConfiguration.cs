/*
 * Declares a default aircraft configuration. Aircraft types, tail numbers, departure and
 * destination airports and weekdays are held as collections, and the date range as nullable dates.
 * Beside these it holds standard passenger, cargo and payload values, a route, two masses as
 * doubles, a configuration id and a cruise profile id with its interpolation flag.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Net.NetworkInformation;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters
{
    public interface IEDefaultAircraftConfiguration
    {
        IEnumerable<string> TypeOfAircrafts {get; set;}
        IEnumerable<string> TailNumbers {get; set;}
        string FlightNumber {get; set;}
        IEnumerable<string> DepartureAirportIdentifiers {get; set;}
        IEnumerable<string> DestinationAirportIdentifiers {get; set;}
        IEnumerable<DayOfWeek> DayOfWeeks {get; set;}
        DateTime? FromDate {get; set;}
        DateTime? ToDate {get; set;}
        int AircraftConfigurationId {get; set;}
        int StandardPax {get; set;}
        /// <summary>
        /// Nullable, like StandardPayload, so a configuration can leave this value unset.
        /// </summary>
        double? StandardCargo {get; set;}
        string Route {get; set;}
        double MTOM {get; set;}
        double MLM {get; set;}
        int CruiseProfileId {get; set;}
        bool CruiseProfileWithInterpolated { get; set; }
        double? StandardPayload {get; set;}
        string FreeText { get; set; }
    }
}
