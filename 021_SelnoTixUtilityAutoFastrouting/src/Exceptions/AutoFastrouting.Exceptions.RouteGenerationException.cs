using System;

namespace SelnoTix.Utility.AutoFastrouting.Exceptions
{
    /// <summary>
    /// An exception thrown if the route generation fails.
    /// </summary>
    public class RouteGenerationException : Exception
    {
        /// <summary>
        /// Constructs a new <see cref="RouteGenerationException"/>.
        /// </summary>
        public RouteGenerationException(string message) : base(message)
        {
        }

        /// <summary>
        /// Constructs a new <see cref="RouteGenerationException"/> with an inner exception.
        /// </summary>
        public RouteGenerationException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
