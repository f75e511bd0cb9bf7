/*
 * Holds one repetitive flight plan entry read from an RPL file: its validity period, flight data,
 * route and remarks. Two entries count as equal when their identifiers match, so the content
 * fields play no part in equality.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace ASRPLFoundation
{
    public class RplEntry : IERPLItem
    {
        public DateTime ValidFrom { get; set; }

        public DateTime ValidUntil { get; set; }

        public string DaysOfOperation { get; set; }

        public string AircraftIdentification { get; set; }

        public string AircraftType { get; set; }

        public string WakeTurbulenceCategory { get; set; }

        public string DepartureAerodrome { get; set; }

        public TimeSpan DepartureTime { get; set; }

        public string DestinationAerodrome { get; set; }

        public TimeSpan TotalEstimatedElapsedTime { get; set; }

        public string EntryType { get; set; }

        public string Route { get; set; }

        public string Remarks { get; set; }

        /// <summary>The flight and the first day of its period: one RPL line.</summary>
        public string GetIdentifier() => AircraftIdentification + " " + ValidFrom.ToString("yyMMdd") + " " + DaysOfOperation;

        /// <summary>
        /// Two entries with the same callsign, first valid day and days string are equal even if
        /// their route, times or remarks differ; null is never equal.
        /// </summary>
        public bool Equals(IERPLItem other) => other != null && other.GetIdentifier() == GetIdentifier();
    }
}
