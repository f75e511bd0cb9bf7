namespace SelnoTix.Domain.ASRoute
{

    /// <summary>
    /// 	<para>The abstract class <see cref="EInflightPath"/> is base class for in-flight direct
    /// 		portions of a flight route.</para>
    /// </summary>
    public class EInflightPath : ERoutePath
    {
        //////////////////////////////////////////////////////////////////////////////////////////
        //// Constructor
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        /// <param name="flightBase">The
        /// 		flight <see cref="ERoutePart"/> defining the flight route this part
        /// 		belongs to.</param>
        /// <param name="pred">Defines the prior portion of the flight route.</param>
        /// <param name="succ">Defines the rear portion of the flight route.</param>
        protected EInflightPath(EFlightRoute flightBase, ERoutePart pred, ERoutePart succ)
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
            // Adds nothing to ERoutePath's check of both neighbours.
            return base.assert();
        }
    }
}
