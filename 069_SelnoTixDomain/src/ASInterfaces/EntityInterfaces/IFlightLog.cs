/*
 * Describes one calculated flight log. Ramp state, both end airports and the ASTime durations are
 * read-only, and everything else is settable: Guid ids, route strings, alternate and procedure
 * sequences, payload, holding fuel notes, passenger counts, warnings, and climb and descent
 * figures. The main log is reached both through a DirectoryInfo path and through a content object.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;
using System;
using System.Collections.Generic;
using System.IO;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.BorderIntersection;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IFlightLog
    {
        IEAircraftState AircraftRampState { get; }

        IEPDFFlightLogSpecification PDFSpecficiation { get; set; }

        Guid Id { get; set; }

        Guid CalcGuid { get; set; }

        /// <summary>
        /// AdequateAirports is settable, while the departure and destination airports below expose
        /// only getters.
        /// </summary>
        List<IAirport> AdequateAirports { get; set; }

        IAirport DestinationAirport { get; }

        IAirport DepartureAirport { get; }

        ASTime FlightDuration { get; }

        ASTime FlightDestinationTime { get; }

        ASTime ATCEndurance { get; }

        IEFlightSpecification Parrent { get; }

        string CalculatedATCRoute { get; set; }

        DirectoryInfo MainLogPath { get; set; }

        IEFlightLogFileContent MainLogContent { get; set; }

        /// <summary>
        /// Each alternate keeps its waypoints as a string and its sequence as an IEFlightSequence,
        /// set separately, so they can disagree unless the caller updates both.
        /// </summary>
        string Alternate1Waypoints { get; set; }

        IEFlightSequence Alternate1Sequence { get; set; }

        string Alternate2Waypoints { get; set; }

        IEFlightSequence Alternate2Sequence { get; set; }

        string DepartureAlternateWaypoints { get; set; }

        IEFlightSequence DepartureAlternateSequence { get; set; }

        IEFlightSequence DPPSequence { get; set; }

        IEFlightSequence DPPAlternateSequence { get; set; }

        IEFlightSequence PDPSequence { get; set; }

        ASMass CalculatedPayload { get; set; }

        string Version { get; set; }

        string SIDIdent { get; set; }

        string STARIdent { get; set; }

        string RouteKey { get; set; }

        int AverageWindComponent { get; set; }

        /// <summary>
        /// Holding fuel minutes are held as a string, so any arithmetic needs parsing first.
        /// </summary>
        string HoldingFuelMinuttes { get; set; }

        string HoldingFuelDescription { get; set; }

        int PaxAuto { get; set; }

        int PaxInitial { get; set; }

        double GainLoss { get; set; }

        List<IEWarning> WarningMessages { get; set; }
        /// <summary>
        /// Climb and descent each pair an ASLength distance with a TimeSpan, while the flight
        /// durations above use ASTime.
        /// </summary>
        ASLength ClimbDistance { get; set; }

        TimeSpan ClimbTime { get; set; }

        ASLength DescentDistance { get; set; }

        TimeSpan DescentTime { get; set; }
        bool NotFileFlight { get; set; }

        /// <summary>
        /// ETP waypoints use the namespace-qualified PPSEXE mainlog waypoint type.
        /// </summary>
        List<PPSEXE.IMainlogWaypoint> ETPWaypoints { get; set; }
    }
}
