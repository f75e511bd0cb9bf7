using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{

    /// <summary>
    /// 	<para>The class <see cref="EDirectNode"/> represents a geographical mandatory
    /// 		in-flight pass-through point which has the identifier <c>"DCT"</c>.</para>
    /// </summary>
    public class EDirectNode : EInflightNode
    {
        //////////////////////////////////////////////////////////////////////////////////////////
        //// Constructor
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        public EDirectNode()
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
            // Adds no check of its own, so this follows EInflightNode and returns true.
            if (base.assert())
            {
                return true;
            }

            return false;
        }
    }
}
