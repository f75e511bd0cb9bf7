/*
 * ASFlightException subtype whose message, wrapping and message-plus-inner constructors each pin
 * the severity to Critical; the wrapping one inherits the base's fixed message.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.ASFlight
{
    public class ASFlightFuelSpecificationLoadException : ASFlightException
    {
        public ASFlightFuelSpecificationLoadException() { }
        public ASFlightFuelSpecificationLoadException(string message)
            : base(message, SeverityLevel.Critical)
        { }

        public ASFlightFuelSpecificationLoadException(Exception ex)
            : base(ex, SeverityLevel.Critical)
        { }
        public ASFlightFuelSpecificationLoadException(string msg, Exception innerEx )
        : base(msg, innerEx, SeverityLevel.Critical){}        
    }
}
