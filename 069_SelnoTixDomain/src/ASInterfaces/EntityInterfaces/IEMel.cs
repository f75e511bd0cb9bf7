/*
 * Describes one MEL entry. It has an active flag and is scoped by aircraft ICAO types, flight
 * number, tail numbers and airport. It carries the limits it imposes: flight level, takeoff and
 * landing mass, passenger count, MNPS, ETOPS, RVSM and anti-ice permissions, fuel and speed
 * deviations, and ATC equipment strings, with its remarks and description.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEMel
    {
        bool IsActive { get; set; }

        IEnumerable<string> TypeOfAircraftIcao { get; set; }

        string FlightNumber { get; set; }
        IEnumerable<string> TailNumber { get; set; }
        string MELItemNumber { get; set; }
        int MaxFlightLevel { get; set; }
        int MaxTakeOffMass { get; set; }
        int MaxLandingMass { get; set; }
        int PaxLimit { get; set; }
        string Airport { get; set; }
        bool MNPS { get; set; }
        bool ETOPS { get; set; }
        int ETOPSMin { get; set; }
        bool RVSM { get; set; }
        /// <summary>
        /// Unlike the plain int limits, these two deviations are nullable, so "not given" differs
        /// from zero.
        /// </summary>
        int? AddFuelDev { get; set; }
        int? SpeedDev { get; set; }
        bool AntiIce { get; set; }
        string ATCEquip10a { get; set; }
        string ATCEquip10b { get; set; }
        string Remarks { get; set; }
        string Description { get; set; }
        string NotInUse17 { get; set; }
        string NotInUse18 { get; set; }
        string NotInUse19 { get; set; }
        string NotInUse21 { get; set; }
        string NotInUse22 { get; set; }
        string NotInUse23 { get; set; }
    }
}
