/*
 * Describes a computed flight log: aircraft ramp state, airports, duration and endurance times,
 * the calculated ATC route and payload, SID and STAR idents, holding fuel text, and separate
 * sequences for alternates, departure alternate and DPP legs.
 */
using System;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.FlightLog
{
    public interface IFlightLogOld
    {
        #region Members

        EAircraftState AircraftRampState { get; }


        /// <summary>
        /// Settable, so the PDF specification can be attached after the log exists.
        /// </summary>
        IEPDFFlightLogSpecification PDFSpecficiation { get; set; }

        Guid Id { get; set; }
        IAirport DestinationAirport { get; }
        IAirport DepartureAirport { get; }
        ASTime FlightDuration { get; }
        ASTime FlightDestinationTime { get; }
        ASTime ATCEndurance { get; }

        /// <summary>
        /// Represents a parrent when used in binding.
        /// </summary>
        IEFlightSpecification Parrent { get; }
        string CalculatedATCRoute { get; set; }
        /// <summary>
        /// Held as a DirectoryInfo, so it points at a directory rather than a single file.
        /// </summary>
        System.IO.DirectoryInfo MainLogPath { get; set; }
        IEFlightLogFileContent MainLogContent { get; set; }
        /// <summary>
        /// Each sequence property holds one leg; none is declared here for the destination leg.
        /// </summary>
        SelnoTix.Domain.ASFlight.EFlightSequence Alternate1Sequence { get; set; }
        SelnoTix.Domain.ASFlight.EFlightSequence Alternate2Sequence { get; set; }
        SelnoTix.Domain.ASFlight.EFlightSequence DepartureAlternateSequence { get; set; }
        SelnoTix.Domain.ASFlight.EFlightSequence DPPSequence { get; set; }
        SelnoTix.Domain.ASFlight.EFlightSequence DPPAlternateSequence { get; set; }
        ASMass CalculatedPayload { get; set; }
        string STARIdent { get; set; }
        String SIDIdent { get; set; }

        /// <summary>
        /// Holding fuel minutes are kept as text, so callers must parse them before doing
        /// arithmetic.
        /// </summary>
        string HoldingFuelMinuttes { get; set; }
        string HoldingFuelDescription { get; set; }
        #endregion
    }
}
