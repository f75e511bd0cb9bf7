/*
 * Wraps a flight navigation event as a path point. Position is fixed once in the constructor: the
 * NAVPosition's position when NAVPosition is set, otherwise the event's own Position.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Domain.ASFlight.FlightEvent;
using SelnoTix.Utility.ASGeometry.Algorithms.Intersection_Algorithms;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.BorderIntersection.Entity
{
    public class BorderIntersectionPointArg : IPathPoint
    {
        public BorderIntersectionPointArg(EFlightNavEvent navEvent)
        {
            NavEvent = navEvent;
            Position = navEvent.NAVPosition!=null ? navEvent.NAVPosition.Position : navEvent.Position;
        }

        /// <summary>
        /// Replacing NavEvent later leaves Position as it was taken from the constructor's event.
        /// </summary>
        public EFlightNavEvent NavEvent { get; set; }

        public ISphericalCoordinate Position { get; private set; }
    }
}
