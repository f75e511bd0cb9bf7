/*
 * Holds one flight log warning as a type code with a header and a message, and checks whether it
 * counts as a warning of a given type.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;

using System.Xml.Serialization;

namespace SelnoTix.Domain.ASFlight.FlightLog
{
    public class EFlightLogWarning : IEWarning
    {
        public EFlightLogWarning()
        {
            // The type is kept as the enum's hash code, and IsWarning compares it the same way, so
            // the two must stay consistent.
            this.Type = EFlightLogWarningTypes.None.GetHashCode();
            this.Header = "";
            this.Message = "";
        }

        public EFlightLogWarning(EFlightLogWarningTypes type, string header, string message)
        {
            this.Type = type.GetHashCode();
            this.Header = header;
            this.Message = message;
        }

        /// <summary>
        /// Returns true only when the type matches and both texts are non-empty. A
        /// default-constructed warning gives false even for None, because its header is empty.
        /// </summary>
        public bool IsWarning(EFlightLogWarningTypes type)
        {
            bool warningIsTypeMatch = false;
            if (this.Type == type.GetHashCode())
            {
                if (!String.IsNullOrEmpty(this.Header) && !String.IsNullOrEmpty(this.Message))
                {
                    warningIsTypeMatch = true;
                }
            }
            return warningIsTypeMatch;
        }

        public string Header { get; set; }
        public string Message { get; set; }
        public int Type { get; set; }
    }
}
