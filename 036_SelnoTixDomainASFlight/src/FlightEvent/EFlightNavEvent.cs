/*
 * Defines a navigation event that adds an optional navigation position and weather data to an
 * instant event. It also defines a plain holder that stores those weather values as integer
 * properties.
 */
using System;
using SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASStringUtility;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.FlightEvent
{
    public class EFlightNavEvent : EFlightInstantEvent, IEFlightNavEvent
    {
        private IEFlightPosition m_NAVPosition;
        public EFlightNavEvent(
            DateTime eventTime,
            ASSphereCoord3D<double, Int32> navPosition,
            EFuelState fuelState,
            FlightEventProcedure proc,
            EFlightPhase phase)
            : base(eventTime, navPosition, fuelState, proc, phase) 
        {
            // The navPosition coordinate goes to the base event's position. The separate
            // NAVPosition starts as null and stays null until a caller assigns a flight position.
            m_NAVPosition = null;
        }

        public IEFlightPosition NAVPosition
        {
            get { return m_NAVPosition; }
            set { m_NAVPosition = value; }
        }

        /// <summary>
        /// Auto-property with no default, so it is null until set; EFlightMetrologicalData below is
        /// one implementation that can be assigned to it.
        /// </summary>
        public SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEFlightMetrologicalData MetrologicalData { get; set; }
    }

    public class EFlightMetrologicalData : IEFlightMetrologicalData {

        public int ISA { get; set; }

        public int Temperature { get; set; }

        public int WindDirection { get; set; }

        public int WindVelocity { get; set; }

        public int WindCorrection { get; set; }

        public int Turbulence { get; set; }
    }
}
