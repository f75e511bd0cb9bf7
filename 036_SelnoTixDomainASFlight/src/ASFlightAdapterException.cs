/*
 * Flight-domain exception whose wrapping and message constructors fix the severity at Critical;
 * the parameterless one passes nothing to its base.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.ASFlight
{
    public class ASFlightAdapterException : ASFlightException
    {
        public ASFlightAdapterException(Exception ex)
            :base(ex, SeverityLevel.Critical)
        {
        }

        public ASFlightAdapterException(string message)
            : base(message, SeverityLevel.Critical) { }
        public ASFlightAdapterException() { }
    }
}
