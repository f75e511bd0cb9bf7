/*
 * Declares an identifiable entry with a validity window and days of operation. It holds aircraft
 * identification, type and wake turbulence category, departure and destination aerodromes,
 * departure time, total estimated elapsed time, entry type, route and remarks, with equality
 * against other entries.
 */
using System;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERPLItem : Identifiable<string>, IEquatable<IERPLItem>
    {
        /// <summary>
        /// The validity bounds are DateTimes, while departure time and elapsed time are TimeSpans.
        /// </summary>
        DateTime ValidFrom { get; set; }
        DateTime ValidUntil { get; set; }
        string DaysOfOperation { get; set; }
        string AircraftIdentification { get; set; }
        string AircraftType { get; set; }
        string WakeTurbulenceCategory { get; set; }
        string DepartureAerodrome { get; set; }
        TimeSpan DepartureTime { get; set; }
        string DestinationAerodrome { get; set; }
        TimeSpan TotalEstimatedElapsedTime { get; set; }
        string EntryType { get; set; }
        string Route { get; set; }
        string Remarks { get; set; }
    }
}
