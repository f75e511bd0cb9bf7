namespace SelnoTix.Domain.ASRoute
{
    /// <summary>
    /// 	<para>The class <see cref="EDoubleIntermediateRoutePath"/> represents a portion of a flight
    /// 		route which after passing a intermediate station travels on a in-flight airway and
    /// 		arriving at another intermediate station (entry/exit).</para>
    /// </summary>
    public class EDoubleIntermediateRoutePath : ESingleIntermediateRoutePath
    {
        /// <summary>An in-flight airway portion that brings the flight to the
        /// 		<see cref="EIntermediateAirport"/>.</summary>
        private EInflightPath m_ArrivePath;

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        /// <param name="flightBase">The
        /// 		flight <see cref="ERoutePart"/> defining the flight route the newly created
        /// 		<see cref="ERoutePath"/> instance part of the flight route.</param>
        /// <param name="arrivalPath">The in-flight airway portion that brings the flight to the
        /// 		intermediate station.</param>
        /// <param name="inter">The
        /// 		<see cref="EIntermediateAirport"/> station of the flight route.</param>
        /// <param name="leavePath">The
        /// 		in-flight airway path that leads the flight away from the
        /// 		<see cref="EIntermediateAirport"/> station.</param>
        public EDoubleIntermediateRoutePath(EFlightRoute flightBase, EInflightPath arrivalPath,
            EIntermediateAirport inter, EInflightPath leavePath)
            : base(flightBase, inter, leavePath)
        {
            // Not checked here. The base constructor has already run its own Assert(false) before
            // this field is set.
            m_ArrivePath = arrivalPath;
        }

        /// <summary>
        /// 	<para>The <c>assert()</c> method checks whether all mandatory variables have been
        /// 		initialized and invariants are not violated.</para>
        /// </summary>
        protected override bool assert()
        {
            // Extends the base check, which covers the intermediate airport and the leave path,
            // with the arrival path.
            return base.assert() && (m_ArrivePath != null);
        }
    }
}
