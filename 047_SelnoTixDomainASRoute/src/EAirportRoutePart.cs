/*
 * Route part tied to an airport from the navigation database and serving as base for the
 * departure, destination and intermediate airport parts, which add their own path checks.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{

    public class EAirportRoutePart : ERoutePart
    {
        private IAirport m_Airport;

        public EAirportRoutePart(EFlightRoute flightBase)
            : base(flightBase)
        {
            m_Airport = null;
        }

        public EAirportRoutePart(EFlightRoute flightBase, IAirport airPortId)
            : base(flightBase)
        {
            m_Airport = airPortId;
        }

        public IAirport Airport => m_Airport;

        /// <summary>
        /// Passes only when an airport is set and its ToString text is non-empty; a part built with
        /// the one-argument constructor has no airport and fails.
        /// </summary>
        protected override bool assert()
        {
            return ((m_Airport != null) && (m_Airport.ToString() != null)
                    && (m_Airport.ToString().Length > 0));
        }
    }
}
