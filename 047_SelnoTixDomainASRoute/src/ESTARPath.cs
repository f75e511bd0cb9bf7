namespace SelnoTix.Domain.ASRoute
{

    /// <summary>
    /// 	<para>The class <see cref="ESTARPath"/> represents a airway-based airport arrival path
    /// 		plan.</para>
    /// </summary>
    public class ESTARPath : EAirportTransitionPath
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
        public ESTARPath(EFlightRoute flightBase, ERoutePath pred, EAirportRoutePart succ)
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
            // The parameter types fix the order: a route path comes before this path and an
            // airport after it. The check itself is ERoutePath's.
            if (base.assert())
            {
                return true;
            }

            return false;
        }
    }
}
