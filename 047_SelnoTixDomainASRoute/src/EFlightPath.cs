using System.Collections.Generic;

namespace SelnoTix.Domain.ASRoute
{
    /// <summary>
    /// 	<para>The class <see cref="EFlightPath"/> represents a airway-based arrival/departure path
    /// 		plan of the flight between the <see cref="EAirportRoutePart"/>s specified.</para>
    /// </summary>
    public class EFlightPath : EInflightPath
    {
        /// <summary>A sequence of single evaluated fix nodes the
        /// 		<see cref="EFlightPath"/> must pass through on its way from origin to
        /// 		destination.</summary>
        private List<EInflightNode> m_NodeSequence;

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
        public EFlightPath(EFlightRoute flightBase, ERoutePart pred, ERoutePart succ)
            : base(flightBase, pred, succ)
        {
        }

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Public member functions
        //////////////////////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// 	<para>The <c>getNodeSequence()</c> method returns a sequence of fix nodes the
        /// 		<see cref="EFlightPath"/> must pass through on its way from origin to
        /// 		destination.</para>
        /// </summary>
        public List<EInflightNode> NodeSequence => m_NodeSequence;

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Protected member functions
        //////////////////////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// 	<para>The <c>assert()</c> method checks whether all mandatory variables have been
        /// 		initialized and invariants are not violated.</para>
        /// </summary>
        protected override bool assert()
        {
            // A null sequence fails the check, while an empty one passes whenever the base checks
            // pass.
            if (base.assert() && (m_NodeSequence != null))
            {
                foreach (EInflightNode nodePtr in m_NodeSequence)
                {
                    // A single null or failing node fails the whole path.
                    if ((nodePtr == null) || (false == nodePtr.Assert(false)))
                    {
                        return false;
                    }
                }

                return true;
            }
            return false;
        }
    }
}
