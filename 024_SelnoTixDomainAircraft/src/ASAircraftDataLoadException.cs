/*
 * Declares an aircraft exception with an extra shorthand constructor that needs only a message and
 * an optional cause.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.Aircraft
{
    public class ASAircraftDataLoadException : ASAircraftException
    {
        #region Construction

        public ASAircraftDataLoadException() : base()
        {
        }
        /// <summary>
        /// This shorthand fixes the severity at WARNING and the sender at null, and leaves the
        /// inner exception null unless one is given.
        /// </summary>
        public ASAircraftDataLoadException(string str, Exception ex = null) : base(SeverityLevel.WARNING, str, ex, null)
        {

        }
        

        public ASAircraftDataLoadException(SeverityLevel severity, string message, Exception innerException, object sender) :
            base(severity, message, innerException, sender)
        {
        }

        #endregion Construction
    }
}
