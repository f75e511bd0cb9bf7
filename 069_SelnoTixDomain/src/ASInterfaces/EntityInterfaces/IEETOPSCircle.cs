using System;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Circles calculated/drawn due to the user request of using ETOPS along this leg.
    /// </summary>
    public interface IEETOPSCircle
    {
        /// <summary>
        /// ETOPS circle: its type, the distance and time it is drawn for, and whether it shows on
        /// CB and map.
        /// </summary>
        TypeOfETOPSCircle TypeOfCircle { get; set; }

        ASLength FlightDistance { get; set; }

        TimeSpan FlightTime { get; set; }

        bool ShowOnCB { get; set; }

        bool ShowOnMap { get; set; }
    }
}
