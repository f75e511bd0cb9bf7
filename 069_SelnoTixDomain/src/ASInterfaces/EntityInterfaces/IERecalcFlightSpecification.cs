/*
 * Specifies a flight recalculation with a read-only job id, Gufi and stopwatch. Settable fields
 * cover the previous FLT text, aircraft id and configuration, passengers, load type and load mass,
 * cruise profile, actual fuel, flight level, departure time, alternates, crew, and a set of RCF
 * airport, waypoint and route strings.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERecalcFlightSpecification
    {
        Guid JobId { get; }

        Guid Gufi { get; }

        /// <summary>
        /// Only the property is read-only; the returned Stopwatch can still be started, stopped and
        /// read by callers.
        /// </summary>
        System.Diagnostics.Stopwatch SW { get; }

        string OldFlightFLT { get; set; }
        string AircraftId { get; set; }
        int AircraftConfiguration { get; set; }
        int Pax { get; set; }
        IELoadType SelectedLoadType { get; set; }
        ASMass Load { get; set; }
        int CruiseProfileId { get; set; }
        ASMass ActualFuel { get; set; }
        int FlightLevel { get; set; }
        DateTime EstimatedTimeOfDeparture { get; set; } // in UTC
        string Alt1 { get; set; }
        string Alt2 { get; set; }

        /// <summary>
        /// The crew is a mutable list, so members can be added in place.
        /// </summary>
        List<IERecalcCrewMember> CrewMembers { get; set; }
        string RCFAirport { get; set; }
        string RCFWaypoint { get; set; }
        string RCFRoute { get; set; }
        string RCFALTAirport { get; set; }
        string RCFALTRoute { get; set; }
    }
}
