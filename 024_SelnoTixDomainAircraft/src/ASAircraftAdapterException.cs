/*
 * Defines two exception types in one chain: ASAircraftAC6AdapterException derives from
 * ASAircraftAdapterException, which derives from ASAircraftException. Neither adds state, and each
 * full constructor hands severity, message, inner exception and sender unchanged to its base.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.Aircraft
{
    public class ASAircraftAC6AdapterException : ASAircraftAdapterException
    {
        #region Construction

        public ASAircraftAC6AdapterException()
        {
        }

        /// <summary>
        /// A catch block for ASAircraftAdapterException also catches this type, because it is a
        /// subclass.
        /// </summary>
        public ASAircraftAC6AdapterException(SeverityLevel severity, string message, Exception innerException, object sender) :
            base(severity, message, innerException, sender)
        {
        }
        #endregion Construction
    }

    public class ASAircraftAdapterException : ASAircraftException
    {
        #region Construction

        public ASAircraftAdapterException()
        {
        }

        public ASAircraftAdapterException(SeverityLevel severity, string message, Exception innerException, object sender) :
            base(severity, message, innerException, sender)
        {
        }
        #endregion Construction
    }
}
