using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{

    /// <summary>
    /// 	<para>The class <see cref="ESingleIntermediateRoutePath"/> is refers to a single portion of
    /// 		a flight route which in addition to a departure and destination airport traverses
    /// 		another airport in-flight.</para>
    /// </summary>
    public class ESingleIntermediateRoutePath : ERoutePart
    {
        /// <summary>The <see cref="EIntermediateAirport"/> this portion of a flight route
        /// 		refers to.</summary>
        private EIntermediateAirport m_IntermediateAirport;

        /// <summary>A in-flight airway portion which brings the flight away from the
        /// 		<see cref="EIntermediateAirport"/>.</summary>
        private EInflightPath m_LeavePath;

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        /// <param name="flightBase">The
        /// 		flight <see cref="ERoutePart"/> defining the flight route the newly created
        /// 		<see cref="ERoutePath"/> instance part of the flight route.</param>
        /// <param name="inter">The
        /// 		<see cref="EIntermediateAirport"/> station of the flight route.</param>
        /// <param name="leavePath">The
        /// 		in-flight airway path that leads the flight away from the
        /// 		<see cref="EIntermediateAirport"/> station.</param>
        public ESingleIntermediateRoutePath(EFlightRoute flightBase, EIntermediateAirport inter,
            EInflightPath leavePath) : base(flightBase)
        {
            // Neither argument is checked here. A null airport makes the Airport property throw
            // NullReferenceException.
            m_IntermediateAirport = inter;
            m_LeavePath = leavePath;
        }

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Protected member functions
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The <c>assert()</c> method checks whether all mandatory variables have been
        /// 		initialized and invariants are not violated.</para>
        /// </summary>
        protected override bool assert()
        {
            // Null checks come first because Assert and hasSameFlightBase dereference their
            // targets. Both parts must also belong to this part's flight route.
            return ((m_LeavePath != null) && (m_IntermediateAirport != null) && m_LeavePath.Assert()
                    && m_IntermediateAirport.Assert() && hasSameFlightBase(m_LeavePath)
                    && hasSameFlightBase(m_IntermediateAirport));
        }

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Public member functions
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The <c>getAirport()</c> method returns to airport this intermediate part of the
        /// 		flight route refers to.</para>
        /// </summary>
        public IAirport Airport => m_IntermediateAirport.Airport;
    }
}
