/*
 * Declares an aircraft exception that adds nothing to ASAircraftException; its full constructor
 * passes severity, message, inner exception and sender straight to the base.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.Aircraft
{
    public class ASAircraftConstraintException : ASAircraftException
    {
        #region Construction

        public ASAircraftConstraintException()
        {
        }

        public ASAircraftConstraintException(SeverityLevel severity, string message, Exception innerException, object sender) :
            base(severity, message, innerException, sender)
        {
        }

       #endregion Construction
    }
}
