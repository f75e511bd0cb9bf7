using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASRoute
{

    /// <summary>
    /// 	<para>The class <see cref="EInflightNodeSequence"/> represents a sequence of single
    /// 		evaluated fix nodes an <see cref="EInflightPath"/> must pass through while it is an
    /// 		airway portion of the flight route.</para>
    /// </summary>
    public class EInflightNodeSequence
    {
        /// <summary>The sequence of fix nodes being part of this
        /// 		<see cref="EInflightNodeSequence"/> object.</summary>
        private List<EInflightNode> m_NodeSequence;

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Constructors
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        public EInflightNodeSequence()
        {
            m_NodeSequence = null;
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
            // Neither this nor assert() is virtual, so subclasses cannot change the rule.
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
        protected bool assert()
        {
            // A list that has not been initialized fails the check. An empty list passes, and the
            // first null or failing node ends the check with false.
            if (m_NodeSequence == null)
            {
                return false;
            }

            foreach (EInflightNode nodePtr in m_NodeSequence)
            {
                if ((nodePtr == null) || (false == nodePtr.Assert()))
                {
                    return false;
                }
            }

            return true;
        }
    }
}
