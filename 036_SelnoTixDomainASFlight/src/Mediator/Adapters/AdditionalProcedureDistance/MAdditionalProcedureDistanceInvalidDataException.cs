/*
 * Exception for invalid additional procedure distance data, always raised at SeverityLevel.Fatal
 * with the inner exception that caused it.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.AdditionalProcedureDistance
{
    public class MAdditionalProcedureDistanceInvalidDataException : ASFlightException
    {
        public MAdditionalProcedureDistanceInvalidDataException(string msg, Exception innerEx)
            : base(msg, innerEx, SeverityLevel.Fatal)
        {
        }
    }
}
