/*
 * ASFlightException subtype with a parameterless constructor and a message constructor that pins
 * the severity to Critical.
 */
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight
{
    public class ASFlightSettingException : ASFlightException
    {
        public ASFlightSettingException() { }
        public ASFlightSettingException(string message) : base(message, SeverityLevel.Critical) { }
    }
}
