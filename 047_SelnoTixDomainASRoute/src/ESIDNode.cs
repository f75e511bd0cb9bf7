using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{

    /// <summary>
    /// 	<para>The class <see cref="ESIDNode"/> represents an airway pass-through point located on a
    /// 		station's departure paths from an airport (SID) which is defined by the procedure name.</para>
    /// </summary>
    internal class ESIDNode : EAirportNode
    {
        //////////////////////////////////////////////////////////////////////////////////////////
        //// Constructors
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        public ESIDNode()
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
            // Adds no check of its own, so this follows EAirportNode and returns true.
            if (base.assert())
            {
                return true;
            }

            return false;
        }

    }
}
