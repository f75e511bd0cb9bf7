/*
 * Defines the final on-block navigation event, which always uses the Normal procedure and the
 * OnBlockPhase code and records the destination airport.
 */
using System;
using SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASFlight.FlightEvent
{
    public class EFlightOnBlockEvent : EFlightNavEvent, IEFlightOnBlockEvent
    {
        private ICAOAirport m_DestinationAirport;

        public EFlightOnBlockEvent(
            DateTime eventTime,
            ASSphereCoord3D<double, Int32> blockPosition,
            EFuelState blockFuelState,
            ICAOAirport airportID)
            : base(eventTime, blockPosition, blockFuelState, FlightEventProcedure.Normal, new EFlightPhase(FlightPhaseCode.OnBlockPhase))
        {

            // The airport is stored as given, including null, and can be replaced later through
            // Destination.
            this.m_DestinationAirport = airportID;
        }
        public ICAOAirport Destination
        {
            get { return m_DestinationAirport; }
            set { m_DestinationAirport = value; }
        }
    }
}
