namespace SelnoTix.Domain.ASRoute
{
    /// <summary>
    /// 	<para>The abstract class <see cref="ERoutePath"/> is base class for all prior and subsequent
    /// 		parts a flight route naming the prior and subsequent path including means of
    /// 		travelling from beginning to end (e.g. taxiing, flight leg, ...)</para>
    /// </summary>
    public class ERoutePath : ERoutePart
    {
        /// <summary>
        /// 	<para>The predecessor <see cref="ERoutePart"/> preceeding this <see cref="ERoutePath"/>
        /// 		in the flight route.</para>
        /// </summary>
        private ERoutePart m_Predecessor;

        /// <summary>
        /// 	<para>The successor <see cref="ERoutePart"/> following this <see cref="ERoutePath"/> in
        /// 		the flight route.</para>
        /// </summary>
        private ERoutePart m_Successor;

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Constructor
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        /// <param name="flightBase">The
        /// 		flight <see cref="ERoutePart"/> defining the flight route the newly created this
        /// 		part of the flight route.</param>
        /// <param name="predecessor">The predecessor portion of the flight route preceeding the
        /// 		exit/arrival portion of the flight route.</param>
        /// <param name="successor">The successor portion of the flight route following the
        /// 		departure/entry portion of the flight route.</param>
        protected ERoutePath(EFlightRoute flightBase, ERoutePart predecessor, ERoutePart successor) : base(flightBase)
        {
            m_Predecessor = predecessor;
            m_Successor = successor;
            // assert() is virtual, so this runs the most-derived override before any derived
            // constructor body has run. Its result is not kept, and it never throws.
            Assert(false);
        }

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Public member functions
        //////////////////////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// 	<para>The <c>getPredecessor()</c> method returns the predecessing flight route
        /// 		portion.</para>
        /// </summary>
        public ERoutePart Predecessor => m_Predecessor;

        /// <summary>
        /// 	<para>The <c>getSuccessor()</c> method returns the following flight route
        /// 		portion.</para>
        /// </summary>
        public ERoutePart Successor => m_Successor;

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Protected member functions
        //////////////////////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// 	<para>The <c>assert()</c> method checks whether all mandatory variables have been
        /// 		initialized and invariants are not violated.</para>
        /// </summary>
        protected override bool assert()
        {
            // Null checks precede hasSameFlightBase, which reads the other part's field. Each
            // neighbour's own Assert runs too, so every neighbour of a passing path has itself
            // passed.
            return ((m_Predecessor != null) && (m_Successor != null) && hasSameFlightBase(m_Predecessor)
                    && hasSameFlightBase(m_Successor) && m_Predecessor.Assert(false) && m_Successor.Assert(false));
        }
    }
}
