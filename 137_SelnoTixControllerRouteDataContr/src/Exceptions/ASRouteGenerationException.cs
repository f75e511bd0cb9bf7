using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Controller.RouteDataController.Exceptions
{
    /// <summary>
    /// A route source could not deliver routes; its severity tells the route data controller
    /// whether to show it as information or as a warning.
    /// </summary>
    [Serializable]
    public class ASRouteGenerationException : ASException
    {
        public ASRouteGenerationException(SeverityLevel severityLevel, string message, Exception innerException = null)
            : base(severityLevel, message, innerException)
        {
        }
    }
}
