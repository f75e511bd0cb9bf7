using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{

    /// <summary>
    /// 	<para>The sbstract class <see cref="EInflightNode"/> represents a in-flight navigation
    /// 		fix.</para>
    /// </summary>
    public class EInflightNode : ENode
    {
        //////////////////////////////////////////////////////////////////////////////////////////
        //// Constructor
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        public EInflightNode()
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
            // Adds no check of its own, so this follows ENode and returns true.
            if (base.assert())
            {
                return true;
            }

            return false;
        }
    }
}
