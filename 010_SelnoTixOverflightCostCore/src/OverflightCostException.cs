/*
 * Base exception for overflight cost errors, with a message and an optional inner exception.
 */
using System;

namespace SelnoTix.OverflightCost.Core
{
    public class OverflightCostException : Exception
    {
        public OverflightCostException(string message, Exception innerException = null)
            : base(message, innerException)
        {
        }
    }
}
