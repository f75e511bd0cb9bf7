/*
 * Pairs a commercial flight number with an ATC callsign. Alongside them it holds weekdays, a
 * nullable FromTime/ToTime window, a departure airport and an internal comment.
 */
using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEATCCallsign
    {
        String CommercialFlightNumber { get; }

        String ATCCallsign { get; }

        List<DayOfWeek> Weekdays { get; }

        DateTime? FromTime { get; }

        DateTime? ToTime { get; }

        IAirport DepartureAirport { get; }

        String InternalComment { get; }
    }
}
