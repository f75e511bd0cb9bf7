/*
 * Departure airport part of a flight route, pairing the airport with its SID departure path.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{

    public class EDepartureAirport : EAirportRoutePart
    {
        private ESIDPath m_SIDPath;

        public EDepartureAirport(EFlightRoute flightBase, IAirport adep)
            : base(flightBase, adep)
        {
            m_SIDPath = null;
        }

        public EDepartureAirport(EFlightRoute flightBase, IAirport adep, ESIDPath sidPath)
            : base(flightBase, adep)
        {
            m_SIDPath = sidPath;
            Assert(false);
        }

        /// <summary>
        /// The result depends on the SID path alone: it must be set and pass its own check, so a
        /// part from the two-argument constructor fails.
        /// </summary>
        protected override bool assert()
        {
            return ((m_SIDPath != null) && m_SIDPath.Assert(false));
        }
    }
}
