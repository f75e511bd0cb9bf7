/*
 * Represents a flight log that is still a draft, built from an aircraft ramp state, a departure
 * time and a route. The three-argument constructor stores these inputs with a fresh flight
 * sequence and then fills the log from that data.
 */
using System;

using System.Xml.Serialization;

using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;

using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.ASFlight.FlightSpecification;


namespace SelnoTix.Domain.ASFlight.FlightLog
{
    public partial class EDraftFlightLog : EFlightLog
    {
        SelnoTix.Domain.Aircraft.EAircraftState m_AircraftRampState;
        EFlightSequence m_FlightSequence;

        public EDraftFlightLog()
        { }
        /// <summary>
        /// All fields are assigned before initialiseFlightSequenceFromData runs. A false result
        /// aborts construction with a Critical ASFlightException. The parameterless constructor
        /// leaves the sequence and ramp state null.
        /// </summary>
        public EDraftFlightLog(EAircraftState acRampState, DateTime timeOfDeparture, EFlightRoute route)
        {
            this.DepartureTime = timeOfDeparture;
            this.Route = route;
            m_FlightSequence = new EFlightSequence();
            m_AircraftRampState = acRampState;
            if (!initialiseFlightSequenceFromData())
                throw new ASFlightException("An error occurred while initialising flight log data from flight sequence", SeverityLevel.Critical);
        }
    }
}
