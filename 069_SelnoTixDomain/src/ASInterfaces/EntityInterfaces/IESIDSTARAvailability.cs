using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Whether a procedure or point is available, and when.
    /// </summary>
    public interface IESIDSTARAvailability
    {
        IEAircraft TypeOfAircraft { get; }

        /// <summary>
        /// Only need to set it for SID and STAR.
        /// </summary>
        IAirport Airport { get; }

        /// <summary>
        /// Identifies the procedure or point checked.
        /// </summary>
        string ProcedureIdent { get; }
        string PointId { get; }

        bool IsAvailable { get; }

        /// <summary>
        ///  for SID, it is destination airport; for STAR, it is departure airport.
        /// </summary>
        IAirport FromToAirport { get; }

        /// <summary>
        /// Optional, only applicable for STAR and SID.
        /// </summary>
        string Runway { get; }

        /// <summary>
        /// Weekdays and time window when the availability holds; null times leave the window open.
        /// </summary>
        List<DayOfWeek> Weekdays { get; }
        DateTime? FromTime { get; }
        DateTime? ToTime { get; }
        string Remarks { get; }
        /// <summary>
        /// Key built from the availability fields.
        /// </summary>
        string GetIdentifier();
    }
}
