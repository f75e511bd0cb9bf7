/*
 * Declares a taxi entry for a set of aircraft at one airport. It holds fuel and time for out and
 * in as integers, a runway id, optional time-of-day and date windows, and flags for landing and
 * takeoff.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public interface IETaxi
    {
        IEnumerable<IEAircraft> TypeOfAircraft { get; set; }
        string AirportIdentifier { get; set; }
        int FuelOut { get; set; }
        int FuelIn { get; set; }
        int TimeOut { get; set; }
        int TimeIn { get; set; }
        string RunwayId { get; set; }
        TimeSpan? FromTime { get; set; }
        TimeSpan? ToTime { get; set; }
        DateTime? FromDate { get; set; }
        DateTime? ToDate { get; set; }
        bool ActiveLanding { get; set; }
        bool ActiveTakeoff { get; set; }
    }
}
