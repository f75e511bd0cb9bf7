using System;

namespace SelnoTix.Domain.ASRoute
{
    /// <summary>
    /// 	<para>The abstract class <see cref="ERoutePart"/> is the base class for all parts of a flight
    /// 		route that form a class hierarchy. Classes for individual parts of a route have to
    /// 		implement the <c>assert()</c> method to check the integrity of the associated part of
    /// 		the flight route.</para>
    /// </summary>
    public class ERoutePart
    {
        /// <summary>The flight <see cref="ERoutePart"/> defining the flight route this part
        /// 		belongs to.</summary>
        private EFlightRoute m_FlightRoute;

        /// <summary>
        /// 	<para>The default constructor.</para>
        /// </summary>
        /// <param name="flightBase">The
        /// 		flight <see cref="ERoutePart"/> defining the flight route the newly created instance
        /// 		of a part of the <see cref="EFlightRoute"/> belongs to.</param>
        public ERoutePart(EFlightRoute flightBase)
        {
            m_FlightRoute = flightBase;
        }

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Public member functions
        //////////////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// 	<para>The <c>assert()</c> method checks whether all mandatory variables have been
        /// 		initialized and invariants are not violated.</para>
        /// </summary>
        public virtual bool Assert(bool bThrowIfError = false)
        {
            // Calls the most-derived assert(). Subclasses add checks by overriding that method,
            // not this wrapper.
            bool result = assert();

            // Throws only when asked to. The exception carries no message, so the failing check is
            // not reported.
            if ((false == result) & bThrowIfError)
            {
                throw new ApplicationException();
            }

            return result;
        }

        /// <summary>
        /// 	<para>The <c>assert()</c> method checks whether all mandatory variables have been
        /// 		initialized and invariants are not violated.</para>
        /// </summary>
        protected virtual bool assert()
        {
            return (m_FlightRoute != null);
        }

        //////////////////////////////////////////////////////////////////////////////////////////
        //// Protected member functions
        //////////////////////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// 	<para>The <c>hasSameFlightBase()</c> method checks whether the given
        /// 		<see cref="ERoutePart"/> <c>other</c> refers to the same flight route this part of a
        /// 		flight route references.</para>
        /// </summary>
        protected virtual bool hasSameFlightBase(ERoutePart other)
        {
            // other must not be null, since its field is read directly; callers check null before
            // calling this.
            return (m_FlightRoute == other.m_FlightRoute);
        }

    }
}
