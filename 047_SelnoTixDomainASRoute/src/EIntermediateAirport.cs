/*
 * Intermediate airport part of a flight route, which needs both a SID path and a STAR path.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{

    public class EIntermediateAirport : EAirportRoutePart
    {
        private ESIDPath m_SIDPath;

        private ESTARPath m_STARPath;

        public EIntermediateAirport(EFlightRoute flightBase, IAirport adep)
            : base(flightBase, adep)
        {
            m_SIDPath = null;
            m_STARPath = null;
        }

        public EIntermediateAirport(EFlightRoute flightBase, IAirport adep, ESIDPath sidPath, ESTARPath starPath)
            : base(flightBase, adep)
        {
            m_SIDPath = sidPath;
            m_STARPath = starPath;
            Assert(false);
        }

        /// <summary>
        /// Both null tests come first, so the short-circuiting &amp;&amp; never calls Assert on a
        /// missing path; a part from the two-argument constructor fails here.
        /// </summary>
        protected override bool assert()
        {
            return ((m_SIDPath != null) && (m_STARPath != null)
                    && m_SIDPath.Assert(false) && m_STARPath.Assert(false));
        }
    }
}
