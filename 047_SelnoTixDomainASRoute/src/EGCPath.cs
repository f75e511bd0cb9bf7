namespace SelnoTix.Domain.ASRoute
{

    /// <summary>
    /// 	<para>The class <see cref="EGCPath"/> represents a grea circle-based departure path plan of
    /// 		the flight between the <see cref="EAirportRoutePart"/>s specified.</para>
    /// </summary>
    public class EGCPath : EInflightPath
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
        /// <param name="adep">The origin airport.</param>
        /// <param name="dest">The destination airport.</param>
        public EGCPath(EFlightRoute flightBase, EAirportRoutePart adep, EAirportRoutePart dest)
            : base(flightBase, adep, dest)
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
            // Inherits the neighbour checks: the origin and destination airports must be set,
            // share this route and pass Assert(false).
            if (base.assert())
            {
                return true;
            }

            return false;
        }
    }
}
