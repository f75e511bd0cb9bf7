/*
 * Defines the base for flight events that happen at a single point, passing all constructor
 * arguments unchanged to EFlightEvent.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase;
using System;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;

namespace SelnoTix.Domain.ASFlight.FlightEvent
{
    public class EFlightInstantEvent : EFlightEvent
    {
        /// <summary>
        /// Protected, so instances can only be made through subclasses such as EFlightNavEvent.
        /// </summary>
        protected EFlightInstantEvent(
            DateTime eventTime,
            ASSphereCoord3D<double, Int32> position,
            SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEFuelState fuelState,
            FlightEventProcedure proc,
            SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEFlightPhase phase)
            : base(eventTime, position, fuelState, proc, phase)
        {
        }

        /// <summary>
        /// Both the getter and the setter only delegate to the EFlightEvent implementation, so
        /// behaviour matches the base property.
        /// </summary>
        public override DateTime ExitTime
        {
            get
            {
                return base.ExitTime;
            }
            set
            {
                base.ExitTime = value;
            }
        }
    }
}
