/*
 * Exception types for the location domain: ASLocationException can wrap a caught exception at
 * error severity, and ASLocationNotImplementedException keeps an optional SystemException to
 * itself.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASLocation
{
    public class ASLocationException : ASDomainException
    {
        public ASLocationException()
            :base()
        {
        }

        /// <summary>
        /// Hands Error severity and the caught exception to the base, and leaves the two other
        /// arguments null.
        /// </summary>
        public ASLocationException(Exception ex)
            : base(SeverityLevel.Error, null, ex, null)
        {
        }
    }

    public class ASLocationNotImplementedException : Exception
    {
        private SystemException m_Exception;

        public ASLocationNotImplementedException(SystemException ce = null)
        {
            m_Exception = ce;
        }
    }
}
