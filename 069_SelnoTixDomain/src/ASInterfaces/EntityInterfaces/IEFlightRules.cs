/*
 * Declares formatting rules for ATC filing text: route, other info built from an IFlightLog,
 * flight level and speed. It also has a short name, settable Speed and Flightlevel values, and
 * Clone.
 */
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightRules
    {
        string FormatATCRoute(string atcRoute);
        string FormatOtherInfo(IFlightLog flightLog);
        string FormatFlightLevel(ASFlightLevel flightLevel);
        /// <summary>
        /// This overload adds an explicit FilingFlightLevelUnit to the flight level formatting.
        /// </summary>
        string FormatFlightLevel(ASFlightLevel flightLevel, FilingFlightLevelUnit flightLevelUnit);
        string FormatSpeed(string speed);
        string ShortName { get; }
        int Speed { get; set; }
        int Flightlevel { get; set; }
        IEFlightRules Clone();
    }
}
