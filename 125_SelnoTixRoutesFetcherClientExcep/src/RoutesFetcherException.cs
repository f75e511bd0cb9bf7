using System;

namespace SelnoTix.RoutesFetcher.Client.Exceptions
{
    /// <summary>
    /// Comprehensive exception definition for the routes fetcher services
    /// </summary>
    public class RoutesFetcherException 
        : Exception
    {
        public RoutesFetcherException() : base()
        { }

        public RoutesFetcherException(string message) : base(message)
        { }

        /// <summary>
        /// Keeps the underlying failure as InnerException, so callers can still inspect the
        /// original cause.
        /// </summary>
        public RoutesFetcherException(string message, Exception innerException) : base(message, innerException)
        { }
    }
}
