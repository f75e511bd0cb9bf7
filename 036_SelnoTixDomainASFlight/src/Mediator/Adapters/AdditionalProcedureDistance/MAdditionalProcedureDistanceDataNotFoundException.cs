/*
 * Exception for missing additional procedure distance data. Both constructors pass
 * SeverityLevel.Fatal to ASFlightException, and one of them also keeps an inner exception as the
 * cause.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.AdditionalProcedureDistance
{
    public class MAdditionalProcedureDistanceDataNotFoundException : ASFlightException
    {
        public MAdditionalProcedureDistanceDataNotFoundException(string msg, Exception innerEx)
            : base(msg, innerEx, SeverityLevel.Fatal)
        {
        }

        public MAdditionalProcedureDistanceDataNotFoundException(string msg)
            : base(msg, SeverityLevel.Fatal)
        {
        }
    }
}
