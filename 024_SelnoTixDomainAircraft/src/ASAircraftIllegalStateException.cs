/*
 * Declares an aircraft exception with no access modifier, so the class is internal and only code
 * in the same assembly can use it.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.Aircraft
{
    class ASAircraftIllegalStateException : ASAircraftException
    {

        public ASAircraftIllegalStateException() : base()
        {
        }

        public ASAircraftIllegalStateException(SeverityLevel severity, string message, Exception innerException, object sender) :
            base(severity, message, innerException, sender)
        {
        }
    }
}
