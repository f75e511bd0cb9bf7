namespace SelnoTix.Domain.ASRoute
{

    /// <summary>
    /// 	<para>The class <see cref="EAirportTransitionPath"/> is the base class for airport in- and
    /// 		out-bound flight paths that involve airports and have a controlled flight close to the
    /// 		airports when departing or arriving.</para>
    /// </summary>
    public class EAirportTransitionPath : ERoutePath
    {
        //////////////////////////////////////////////////////////////////////////////////////////
        //// Constructor
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        /// <param name="flightBase">The
        /// 		flight <see cref="ERoutePart"/> defining the flight route the newly created
        /// 		<see cref="ERoutePath"/> instance part of the flight route.</param>
        /// <param name="pred">The predecessor portion of the flight route preceeding the
        /// 		departure,controll-exit or arrival-boarder portion of the flight route.</param>
        /// <param name="succ">The sucessor portion of the flight route following the
        /// 		departure,controll-exit or arrival-boarder portion of the flight route.</param>
        protected EAirportTransitionPath(EFlightRoute flightBase, ERoutePart pred, ERoutePart succ)
            : base(flightBase, pred, succ)
        {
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
            // Adds nothing: both neighbours must be set, must share this part's flight route and
            // must pass their own Assert(false).
            return base.assert();
        }
    }
}
