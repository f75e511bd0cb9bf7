using System;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{
    /// <summary>
    /// 	<para>The sbstract class <see cref="ENode"/> represents a mandatory pass-through point and
    /// 		is the base class for all types of flight route nodes.</para>
    /// </summary>
    public abstract class ENode
    {
        //////////////////////////////////////////////////////////////////////////////////////////
        //// Constructor
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        protected ENode()
        {
        }

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Public member functions
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The <c>assert()</c> method checks whether all mandatory variables have been
        /// 		initialized and invariants are not violated.</para>
        /// </summary>
        public bool Assert(bool bThrowIfError = false)
        {
            // Non-virtual wrapper: subclasses change behaviour only through assert().
            bool result = assert();

            if ((false == result) & bThrowIfError)
            {
                throw new ApplicationException();
            }

            return result;
        }

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Protected member functions
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The <c>assert()</c> method checks whether all mandatory variables have been
        /// 		initialized and invariants are not violated.</para>
        /// </summary>
        protected virtual bool assert()
        {
            // The base rule accepts every node. The node subclasses only defer to it, so every
            // node's Assert returns true.
            return true;
        }
    }
}
