/*
 * Exception type for invalid CSV data, a subtype of the invalid-data exception.
 */
using System;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.StandardAlternate
{

    public class MStandardAlternateInvalidCsvDataException : MStandardAlternateInvalidDataException
    {
        /// <summary>
        /// The only constructor takes a message and an inner exception and passes both to the base.
        /// </summary>
        public MStandardAlternateInvalidCsvDataException(String msg, Exception innerEx) : base(msg, innerEx) {}
    }
}
