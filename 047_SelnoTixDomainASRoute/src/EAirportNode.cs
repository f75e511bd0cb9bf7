using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{
    /// <summary>
    /// 	<para>The sbstract class <see cref="ENode"/> represents a mandatory pass-through point and
    /// 		is the base class for all types of flight route nodes.</para>
    /// </summary>
    internal class EAirportNode : ENode
    {
        //////////////////////////////////////////////////////////////////////////////////////////
        //// Constructor 
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        public EAirportNode()
            : base()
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
            // Adds no check of its own: the result is exactly ENode's, which is true.
            if (base.assert())
            {
                return true;
            }

            return false;
        }
    }
}
