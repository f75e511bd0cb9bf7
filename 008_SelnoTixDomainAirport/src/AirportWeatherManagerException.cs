/*
 * Wraps a message and inner exception in an ASException at fixed Critical severity, passing null
 * as the base's final argument.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.Airport
{
    public class AirportWeatherManagerException : ASException
    {
        #region CTORs

        public AirportWeatherManagerException(string message, Exception innerEx)
            : base(SeverityLevel.Critical, message, innerEx, null)
        {
        }

        #endregion CTORs
    }
}
