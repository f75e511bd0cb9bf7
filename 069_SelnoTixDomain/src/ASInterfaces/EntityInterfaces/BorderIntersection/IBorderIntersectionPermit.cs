/*
 * Ties a Permit string to read-only matching criteria: STS values, aircraft types, flight numbers,
 * a departure window, weekdays and three country codes.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.BorderIntersection
{
    public interface IBorderIntersectionPermit
    {
        List<string> STS { get; }

        List<IEAircraftType> AirCraftTypes { get; }

        List<string> FltNumbers { get; }

        /// <summary>
        /// Both window bounds are nullable, so either end can be left open.
        /// </summary>
        DateTime? DepartureFromDateTime { get; }

        DateTime? DepartureToDateTime { get; }

        List<DayOfWeek> Weekdays { get; }

        IECountryCode DepartureCountryCode { get; }

        IECountryCode CountryCode { get; }

        IECountryCode DestinationCountryCode { get; }

        string Permit { get; }
    }
}
