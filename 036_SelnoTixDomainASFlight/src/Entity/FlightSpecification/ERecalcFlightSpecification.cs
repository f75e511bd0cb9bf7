/*
 * Carries the inputs for recalculating a flight: aircraft, alternates, crew, load, fuel, departure
 * time and RCF route fields, all of them freely settable. A job id, a Gufi and a stopwatch are
 * fixed at construction.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;

    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Utility.ASUnits.ASMass;

    public class ERecalcFlightSpecification : IERecalcFlightSpecification
    {
        private Guid m_JobId;

        private Guid m_Gufi;

        private Stopwatch m_SW;

        /// <summary>
        /// The three identity values have no setters, so they cannot change after construction. The
        /// Stopwatch is stored by reference, so SW returns the same instance the caller passed and
        /// reflects its running state.
        /// </summary>
        public ERecalcFlightSpecification(Guid iJobId, Guid iGufi, Stopwatch iSW)
        {
            m_JobId = iJobId;
            m_Gufi = iGufi;
            m_SW = iSW;
        }

        public ASMass ActualFuel { get; set; }

        public string AircraftId { get; set; }

        public string Alt1 { get; set; }

        public string Alt2 { get; set; }

        public int AircraftConfiguration { get; set; }

        public List<IERecalcCrewMember> CrewMembers { get; set; }

        public int CruiseProfileId { get; set; }

        public int FlightLevel { get; set; }

        public Guid Gufi => m_Gufi;

        public Guid JobId => m_JobId;

        public Stopwatch SW => m_SW;

        public ASMass Load { get; set; }

        public string OldFlightFLT { get; set; }

        public int Pax { get; set; }

        public IELoadType SelectedLoadType { get; set; }

        public DateTime EstimatedTimeOfDeparture { get; set; }

        public string RCFAirport { get; set; }

        public string RCFWaypoint { get; set; }

        public string RCFRoute { get; set; }

        public string RCFALTAirport { get; set; }

        public string RCFALTRoute { get; set; }
    }
}
