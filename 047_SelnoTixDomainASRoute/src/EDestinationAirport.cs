/*
 * Destination airport part of a flight route, pairing the airport with its STAR arrival path.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{

    public class EDestinationAirport : EAirportRoutePart
    {
        private ESTARPath m_STARPath;

        public EDestinationAirport(EFlightRoute flightBase, IAirport adep)
            : base(flightBase, adep)
        {
            m_STARPath = null;
        }

        public EDestinationAirport(EFlightRoute flightBase, IAirport adep, ESTARPath starPath)
            : base(flightBase, adep)
        {
            m_STARPath = starPath;
            Assert(false);
        }

        /// <summary>
        /// The result depends on the STAR path alone: it must be set and pass its own check, so a
        /// part from the two-argument constructor fails.
        /// </summary>
        protected override bool assert()
        {
            return ((m_STARPath != null) && m_STARPath.Assert(false));
        }
    }
}
