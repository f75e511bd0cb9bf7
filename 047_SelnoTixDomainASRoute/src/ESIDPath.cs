namespace SelnoTix.Domain.ASRoute
{

    /// <summary>
    /// 	<para>The class <see cref="ESIDPath"/> represents a airway-based airport departure path
    /// 		plan.</para>
    /// </summary>
    public class ESIDPath : EAirportTransitionPath
    {
        //////////////////////////////////////////////////////////////////////////////////////////
        //// Constructors 
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        /// <param name="flightBase">The
        /// 		flight <see cref="ERoutePart"/> defining the flight route this part
        /// 		belongs to.</param>
        /// <param name="pred">Defines the prior portion of the flight route.</param>
        /// <param name="succ">Defines the rear portion of the flight route.</param>
        public ESIDPath(EFlightRoute flightBase, EAirportRoutePart pred, ERoutePath succ)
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
            // The parameter types fix the order: an airport comes before this path and a route
            // path after it. The check itself is ERoutePath's.
            if (base.assert())
            {
                return true;
            }

            return false;
        }
    }
}
